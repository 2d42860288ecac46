' Builds the in-memory control objects for one calibration window from the rows of a control
' table. Each row of a supported control type becomes a CtrlWinClass, is filled from the row's
' columns, and is added to the caller's dictionary under its ID. Along the way each control's
' device file is resolved, and the user may be asked to pick a replacement when the file is
' missing. Resolved devices are recorded in the caller's loaded-device and used-device lists so
' that later rows reuse them. Defaults for optional columns are written back into the current
' record. If no device can be resolved for a row, every control gathered so far is disposed, the
' window state is marked not loaded, and loading stops with False.
Imports LandaVik.GlobaliSBCT
Imports LandaVik.ECTDeviceFunctions
Imports LandaVik.StringModule
Imports System.IO.File
Imports System.IO.StringWriter
Imports System.IO.StringReader
Imports System.IO.Path
Imports System.Data.OleDb.OleDbConnection
Imports Devcomponents.DotNetbar
Imports ECTDbClassLibrary
Imports LorneDor
Imports VallaLin
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule
Imports GallaNor.EvneZa
Imports IxneLor.FormAndControlModule
Imports AppState
Imports App.Devices
Imports Application

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

  ''' <summary>
  ''' Walks every record of table from the first and returns True once all have been read. It
  ''' returns False only when a control's device file cannot be found or chosen. The has…Field flags
  ''' and missingFields tell it which optional columns the caller found in the table. loadedDevices
  ''' and usedDevices are extended in place, so the caller sees devices that were added here. The
  ''' record cursor of table is left past the last record.
  ''' </summary>
  Private Function LoadWindowControls(ByVal keepAlignment As Boolean, ByVal windowIndex As Short, ByVal smoothingLevel As Integer, _
                                ByVal loadedDevices As List(Of DisplayState.ProgramInfo), _
                                ByVal usedDevices As List(Of DisplayState.ProgramInfo), _
                                ByRef table As EFITBaseNET, ByVal missingFields As List(Of String), _
                                ByVal hasSamplingIntervalField As Boolean, ByVal hasSamplingTypeField As Boolean, ByVal hasLedSizeField As Boolean, _
                                ByVal hasGaugeDividerField As Boolean, ByVal hasGaugeDelayField As Boolean, _
                                ByVal hasGaugeMajorField As Boolean, _
                                ByVal hasGaugeXmlField As Boolean, ByVal hasCommandSizeField As Boolean, ByVal hasCommandHueField As Boolean, _
                                ByVal hasAlignToDbField As Boolean, _
                                ByVal controls As Collections.Generic.Dictionary(Of Integer, CtrlWinClass)) As Boolean

    ' Starts as False so that the early exit for an unresolved device returns False without
    ' assigning anything.
    Dim result As Boolean = False

    ' controlStep is overwritten from each record's ControlStep column before it is tested in the
    ' MEM representation switch, so no value carries over from the previous row.
    Dim controlId, controlStep As Integer

    ' These four strings live across all records. lastDevicePath and deviceBaseName let
    ' consecutive rows on the same device skip reloading it, and firstDeviceBase keeps the base
    ' name of the first non-label control.
    Dim devicePath As String = ""
    Dim firstDeviceBase As String = ""
    Dim lastDevicePath As String = ""
    Dim deviceBaseName As String = ""


    ' An empty table skips the loop entirely and the function still returns True with no controls
    ' added.
    If table.ELVENODtbTableRecordsCount > 0 Then
      table.ELVENODtbTableRecordsMoveFirst()
      Do Until table.ELVENODtbTableRecordsEof
        Dim controlType As Short = CShort(table.ELVENODtbTableRecordSet("ControlType"))
        Select Case controlType
          ' Only these control types are built. Rows of any other type fall to Case Else, but the
          ' cursor is still advanced at the bottom of the loop.
          Case 1, 2, 4, 5, 6, 11, 13

            ' Val tolerates a non-numeric ID by yielding 0, and CShort then limits the ID to the
            ' Short range.
            controlId = CShort(Val(table.ELVENODtbTableRecordSet("ID")))
            ' The timestamped key goes into MyKeyInCollection, while the dictionary below is keyed
            ' by the plain ID.
            Dim key = BuildTimestampedId(windowIndex, controlId)

            Dim newControl As New CtrlWinClass

            Dim canAddress As Byte = 0

            With newControl
              .MyKeyInCollection = key
              .windowindex = windowIndex
              .tipo = controlType
              ' POT controls start with the literal "NONE" as their last value string.
              If .tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                .LastF4ValorePotComeStringa_ING = "NONE"
              End If

              .ID = controlId
              ' Provisional write order equal to the ID. It is replaced from the ControlTag column
              ' further down.
              .OrdineScritturaPerLogStoreEChart = .ID

              .SmoothingLevel = smoothingLevel

              ' TabAdr becomes the static table index. A non-negative index later selects
              ' indexed-variable addressing when the title gives no address.
              .VarAddressAndSize.VarSource.StaticTableIndex = table.ELVENODtbTableRecordSet("TabAdr")

              ' A missing or unconvertible CanAdr is only logged, and canAddress stays 0. That 0
              ' is what the missing-device prompt and the device dialog settings then receive.
              Try
                canAddress = table.ELVENODtbTableRecordSet("CanAdr")
              Catch ex As Exception
                SuperDebugPrint(ex.Message)
              End Try

              ' The DBName column is resolved to a path and normalised by the device store before
              ' any factory paths are looked up.
              Dim deviceName As String = MdiController.DeviceXmlStore.Xmlforce(UCase(ResolveDevicePath(table.ELVENODtbTableRecordSet("DBName"))))

              Dim TempFactoryBasePath, TempFactoryFullPath, TempFactoryDescPath As String

              TempFactoryBasePath = "" : TempFactoryFullPath = "" : TempFactoryDescPath = ""
              ' Labels skip the factory lookup, so DbMis_set receives three empty strings for
              ' them.
              If .tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then
                MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(deviceName, TempFactoryBasePath, TempFactoryFullPath, TempFactoryDescPath)
              End If

              .DbMis_set(TempFactoryBasePath, TempFactoryFullPath, TempFactoryDescPath)

              If .tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then
                ' Only the first non-label control sets firstDeviceBase here. The device-loading
                ' branches below may replace it later.
                If firstDeviceBase = "" Then
                  firstDeviceBase = .DbMisBasePuro_get()
                End If
              End If
              Select Case .tipo
                Case CtrlTypeEnum.CTRL_TIPO_TESTO 'label
                  ' Labels carry no device, so their base name is cleared and none of the device
                  ' resolution below runs for them.
                  .DbMisBasePuro_set("")
                Case Else
                  'SE IL DATABASE ASSOCIATO NON ESISTE PROVA A TROVARLO CERCANDOLO TRA QUELLI CARICATI YA
                  Dim baseDevice As String
                  ' The multi-device suffix is stripped before the file check, and the same
                  ' stripping is used at every existence test in this function.
                  If System.IO.File.Exists(CleanMultiDeviceSuffix(.DbMisCompleto_get())) = False Then
                    baseDevice = .DbMisBasePuro_get
                    devicePath = ""
                    ' Before asking the user, the function looks for a replacement already chosen
                    ' for an earlier row. A match needs the same title (trimmed, case-insensitive)
                    ' and the same base device stored in Version.
                    For Each curDevice In loadedDevices
                      If Trim(UCase(curDevice.Title)) = Trim(UCase(.DbMisCompleto_get())) And curDevice.Version = baseDevice Then
                        devicePath = UCase(curDevice.FilePath)
                        Exit For
                      End If
                    Next
                    If devicePath = "" Then
                      ' The prompt shows the missing device and the CAN address in brackets. Any
                      ' answer other than Yes leaves devicePath empty, which leads to the abort
                      ' below.
                      Dim answer As MsgBoxResult = Dialogs.CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, MsgBoxStyle.YesNo, 18, New String() {"[" & .DbMisCompleto_get() & " - EDI ID =" & Trim(canAddress) & "]"})
                      If answer = MsgBoxResult.Yes Then
                        ' These settings prepare FrmDeviceChannel to browse from the missing
                        ' device's base with this control's CAN address. ApriReportS is set only
                        ' for POT controls.
                        DisplayState.Settings.LoadFileSelected = ""
                        DisplayState.Settings.LoadFilePreAllEvent = 0
                        DisplayState.Settings.FormBaseBasePath = baseDevice
                        DisplayState.Settings.iDCan = canAddress
                        DisplayState.Settings.TitleS = ""
                        DisplayState.Settings.ParamAllS = ""
                        DisplayState.Settings.DefFullNameS = ""
                        DisplayState.Settings.UseDepProp = False
                        DisplayState.Settings.EseguiDirect = False
                        DisplayState.Settings.TitolotabS = "Channels"
                        DisplayState.Settings.ApriReportS = (.tipo = CtrlTypeEnum.CTRL_TIPO_POT)
                        ' Write permission is raised only for the duration of the modal dialog and
                        ' then restored to its earlier value.
                        Dim previousWritePermission As Boolean = MdiController.WritePermission
                        MdiController.WritePermission = True
                        DisplayState.PendingCount = windowIndex
                        My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                        MdiController.WritePermission = previousWritePermission

                        ' After the dialog the base path is cleared, and the user's choice is read
                        ' from DefFullNameS.
                        DisplayState.Settings.FormBaseBasePath = ""
                        DisplayState.Settings.iDCan = canAddress

                        'sistemiamo la sigla da caricare sul controllo 
                        devicePath = MdiController.DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DisplayState.Settings.DefFullNameS)

                        If System.IO.File.Exists(CleanMultiDeviceSuffix(devicePath)) Then
                          ' Choosing a replacement marks the window data as modified.
                          DisplayState.FormStates(windowIndex).StatoDatiModificati = True

                          'aggiungiamo il device scelto dall'utente al gruppo BaseCollection
                          devicePath = Trim(UCase(devicePath))
                          ' Recording the replacement under the missing title and base lets later
                          ' rows that refer to the same missing device find it in the loop above
                          ' without prompting again.
                          Dim newDevice As DisplayState.ProgramInfo
                          newDevice.Title = UCase(.DbMisCompleto_get())
                          newDevice.FilePath = UCase(devicePath)
                          newDevice.Version = baseDevice
                          loadedDevices.Add(newDevice)

                          'recupero del valore attuale del device caricato
                          If DisplayState.FormStates(windowIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, devicePath, MdiController.DeviceXmlStore) Then
                            Dim SendDefault_as_Is_from_Device_Properties As Boolean = False
                            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent,
                                                                                                            MdiController.DeviceXmlStore,
                                                                                                            MdiController.ServerNodes(0).ECTCommObj,
                                                                                                            StreamCopy.AppUtilities.RecentItems, DisplayState.IsTooltipShown, SendDefault_as_Is_from_Device_Properties,
                                                                                                            True,
                                                                                                            True,
                                                                                                            DisplayState.FormStates(windowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset,
                                                                                                            DisplayState.FormStates(windowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, devicePath, deviceBaseName)
                          End If
                        Else
                          devicePath = ""
                        End If
                      Else
                        devicePath = ""
                      End If
                    End If
                    ' Covers both a rejected prompt and a dialog choice whose file does not exist.
                    ' Controls built so far are disposed, but they are left in the dictionary, and
                    ' the window is flagged unloaded and unmodified.
                    If Not System.IO.File.Exists(CleanMultiDeviceSuffix(devicePath)) Then
                      For Each existingControl In controls.Values
                        existingControl.Dispose()
                      Next
                      DisplayState.FormStates(windowIndex).StatoDatiModificati = False
                      DisplayState.FormStates(windowIndex).Loaded = False
                      Return result
                    End If
                    Dim ZZTempFactoryBasePath, ZZTempFactoryFullPath, ZZTempFactoryDescPath As String

                    ZZTempFactoryBasePath = "" : ZZTempFactoryFullPath = "" : ZZTempFactoryDescPath = ""
                    ' The factory paths are derived again from the resolved device path, so the
                    ' control now points at the replacement rather than the missing file.
                    MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(UCase(devicePath), ZZTempFactoryBasePath, ZZTempFactoryFullPath, ZZTempFactoryDescPath)

                    .DbMis_set(ZZTempFactoryBasePath, ZZTempFactoryFullPath, ZZTempFactoryDescPath)

                    ' deviceBaseName, passed as the last argument, is copied into firstDeviceBase
                    ' after the properties are loaded.
                    If DisplayState.FormStates(windowIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, .DbMisCompleto_get(), MdiController.DeviceXmlStore) Then
                      Dim SendDefault_as_Is_from_Device_Properties As Boolean = False
                      TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent,
                                                                                                      MdiController.DeviceXmlStore,
                                                                                                      MdiController.ServerNodes(0).ECTCommObj,
                                                                                                      StreamCopy.AppUtilities.RecentItems, DisplayState.IsTooltipShown, SendDefault_as_Is_from_Device_Properties,
                                                                                                      True,
                                                                                                      True,
                                                                                                      DisplayState.FormStates(windowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset,
                                                                                                      DisplayState.FormStates(windowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, .DbMisCompleto_get(), deviceBaseName)
                      firstDeviceBase = deviceBaseName
                    End If
                  Else
                    'se vado a caricare un nuovo valore di variabile verificare se il 
                    'database è già caricato
                    If UCase(.DbMisCompleto_get()) <> lastDevicePath Then
                      'File esistente, provo a cercarlo tra quelli caricati
                      If DisplayState.FormStates(windowIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, .DbMisCompleto_get(), MdiController.DeviceXmlStore) Then
                        Dim SendDefault_as_Is_from_Device_Properties As Boolean = False
                        ' deviceBaseName is taken from the control before the properties call, and
                        ' whatever it holds afterwards becomes firstDeviceBase.
                        deviceBaseName = .DbMisBasePuro_get()
                        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent,
                                                                                                        MdiController.DeviceXmlStore,
                                                                                                        MdiController.ServerNodes(0).ECTCommObj,
                                                                                                        StreamCopy.AppUtilities.RecentItems, DisplayState.IsTooltipShown, SendDefault_as_Is_from_Device_Properties,
                                                                                                        True,
                                                                                                        True,
                                                                                                        DisplayState.FormStates(windowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset,
                                                                                                        DisplayState.FormStates(windowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, .DbMisCompleto_get(), deviceBaseName)
                        firstDeviceBase = deviceBaseName
                      End If
                      ' The path is remembered even when SetCurrentDtb fails, so the next row on
                      ' the same device does not retry.
                      lastDevicePath = UCase(.DbMisCompleto_get())
                    End If
                  End If
                  ' For a row whose device matches lastDevicePath, deviceBaseName still holds the
                  ' value from the row that loaded it, and that value becomes this control's base
                  ' name.
                  .DbMisBasePuro_set(deviceBaseName)
              End Select

              Dim found As Boolean
              found = False
              ' Each distinct pair of device path and base name is added to usedDevices once, and
              ' only if its file exists. Title is left empty for these entries.
              If System.IO.File.Exists(CleanMultiDeviceSuffix(.DbMisCompleto_get())) Then
                For Each cur In usedDevices
                  If Trim(UCase(cur.FilePath)) = Trim(UCase(.DbMisCompleto_get())) And cur.Version = .DbMisBasePuro_get() Then
                    found = True
                    Exit For
                  End If
                Next
                If Not found Then
                  Dim TempDev As DisplayState.ProgramInfo
                  TempDev.FilePath = Trim(UCase(.DbMisCompleto_get()))
                  TempDev.Version = .DbMisBasePuro_get()
                  TempDev.Title = ""
                  usedDevices.Add(TempDev)
                End If
              End If

              If hasAlignToDbField Then
                .AlignToDB = table.ELVENODtbTableRecordSet("AlignToDB")
              Else
                .AlignToDB = False
              End If

              ' The ControlTag column replaces the provisional write order set from the ID.
              .OrdineScritturaPerLogStoreEChart = CShort(Val(table.ELVENODtbTableRecordSet("ControlTag")))

              Dim ControlUnzoomedXPosition, ControlUnzoomedYPosition As Integer

              ' Positions are divided down, snapped to the window grid, then multiplied back up.
              ' If DefaultPageRows were 15, a stored X of 1234 gives 82.27, which becomes 82 when
              ' assigned to Integer. If the snap leaves 82, the result is 1230.
              ControlUnzoomedXPosition = CDbl(table.ELVENODtbTableRecordSet("ControlPosX")) / MdiController.DefaultPageRows

              ControlUnzoomedYPosition = CDbl(table.ELVENODtbTableRecordSet("ControlPosY")) / MdiController.DefaultColumnCount


              ControlUnzoomedXPosition = DisplayState.FormStates(windowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(ControlUnzoomedXPosition)
              ControlUnzoomedYPosition = DisplayState.FormStates(windowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(ControlUnzoomedYPosition)


              .ControlUnzoomedXPosition = ControlUnzoomedXPosition * MdiController.DefaultPageRows
              .ControlUnzoomedYPosition = ControlUnzoomedYPosition * MdiController.DefaultColumnCount

              .CustomTitle = table.ELVENODtbTableRecordSet("ControlText1")
              .CustomAuxiliaryText = table.ELVENODtbTableRecordSet("ControlText2")
              ' Each stored colour integer goes through a .NET Color and back, so the property
              ' holds the integer form that GetIntColorFromNET produces.
              .CustomValueBackcolor = Val(table.ELVENODtbTableRecordSet("ControlBackColor"))
              Dim temp As Color = GetNETColorFromInt(.CustomValueBackcolor)
              .CustomValueBackcolor = GetIntColorFromNET(temp)
              .CustomValueForecolor = Val(table.ELVENODtbTableRecordSet("ControlForeColor"))
              temp = GetNETColorFromInt(.CustomValueForecolor)
              .CustomValueForecolor = GetIntColorFromNET(temp)
              Dim fontName As String
              Dim fontSize As Single
              Dim isBold, isStrike, isItalic, isUnderline As Boolean
              fontName = table.ELVENODtbTableRecordSet("ControlFontName")
              fontSize = DisplayState.DisplayFont.Size
              ' A size that is zero, negative, or non-numeric (Val gives 0) falls back to the
              ' application display font size.
              If CSng(Val(table.ELVENODtbTableRecordSet("ControlFontSize"))) > 0 Then fontSize = Val(table.ELVENODtbTableRecordSet("ControlFontSize"))
              isBold = table.ELVENODtbTableRecordSet("ControlFontBold")
              isStrike = table.ELVENODtbTableRecordSet("ControlFontStrike")
              isItalic = table.ELVENODtbTableRecordSet("ControlFontItalic")
              isUnderline = table.ELVENODtbTableRecordSet("ControlFontUnderline")
              Dim fS As FontStyle
              fS = Nothing
              ' Font style flags are OR-ed onto Regular, so any combination of bold, italic,
              ' strikeout and underline is kept.
              fS = FontStyle.Regular
              If isBold Then fS = fS Or FontStyle.Bold
              If isItalic Then fS = fS Or FontStyle.Italic
              If isStrike Then fS = fS Or FontStyle.Strikeout
              If isUnderline Then fS = fS Or FontStyle.Underline
              .ControlFont = New Font(fontName, fontSize, fS)
              Dim addressValue As Long
              ' The ControlMax column holds the variable address. A negative value leaves the
              ' address in its initialized state instead of setting it.
              addressValue = CLng(Val(table.ELVENODtbTableRecordSet("ControlMax")))
              Dim addr As New AddressS
              addr.Initialize()
              If addressValue < 0 Then
                addr.Initialize()
              Else
                addr.SetAddress(addressValue)
              End If
              .VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown) = addr

              Select Case .tipo
                Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                  ' For memory and memory-dump controls the custom size is the larger of
                  ' ControlMin and ControlAlarm, for example 4 and 8 give 8. All other types get
                  ' size 0.
                  .VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = MaxOfInt(Val(table.ELVENODtbTableRecordSet("ControlMin")), Val(table.ELVENODtbTableRecordSet("ControlAlarm")))
                Case Else
                  .VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = 0
              End Select
              .EsponenteBase2NByteMemDumpRiga = Val(table.ELVENODtbTableRecordSet("ControlWarning"))
              controlStep = Val(table.ELVENODtbTableRecordSet("ControlStep"))

              .PotSliderOrientation = Val(table.ELVENODtbTableRecordSet("ControlGaugeType"))

              .CtrlAggiornabile = True

              .CustomTitlePosition = Val(table.ELVENODtbTableRecordSet("ControlPosTxt1"))
              .CustomAuxiliaryTextPosition = Val(table.ELVENODtbTableRecordSet("ControlPosTxt2"))
              .LarghezzaTesto1 = ParseDouble(table.ELVENODtbTableRecordSet("ControlWidthTxt1"))
              .LarghezzaTesto2 = ParseDouble(table.ELVENODtbTableRecordSet("ControlWidthTxt2"))
              .LarghezzaTestoV = ParseDouble(table.ELVENODtbTableRecordSet("ControlWidthTxtV"))

              .CustomTitleForeColor = Val(table.ELVENODtbTableRecordSet("ControlNameForeColor"))
              temp = GetNETColorFromInt(.CustomTitleForeColor)
              .CustomTitleForeColor = GetIntColorFromNET(temp)

              .CustomTitleBackColor = Val(table.ELVENODtbTableRecordSet("ControlNameBackColor"))
              temp = GetNETColorFromInt(.CustomTitleBackColor)
              .CustomTitleBackColor = GetIntColorFromNET(temp)


              .StoreToCalibration1Enable = CShort(Val(table.ELVENODtbTableRecordSet("ControlStoreMapNumber"))) > CShort(0)
              .StoreDescriptorName = table.ELVENODtbTableRecordSet("ControlStoreDescriptorName")
              .StoreMapVisibility = table.ELVENODtbTableRecordSet("ControlStoreMapVisibility")
              If Not .StoreMapVisibility Then .StoreToCalibration1Enable = False

              ' Graph columns are optional. When a column is missing, the colour defaults to -1,
              ' both axes to visible, and automatic minimum and maximum to off.
              If table.ELVENODtbTableFieldExists("ControlGraphColor", 0) Then
                .GraphColor = table.ELVENODtbTableRecordSet("ControlGraphColor")
              Else
                .GraphColor = -1
              End If

              If table.ELVENODtbTableFieldExists("GraphRightAxisIsVisible", 0) Then
                .RightAxisIsVisible = table.ELVENODtbTableRecordSet("GraphRightAxisIsVisible")
              Else
                .RightAxisIsVisible = True
              End If
              If table.ELVENODtbTableFieldExists("GraphLeftAxisIsVisible", 0) Then
                .LeftAxisIsVisible = table.ELVENODtbTableRecordSet("GraphLeftAxisIsVisible")
              Else
                .LeftAxisIsVisible = True
              End If
              If table.ELVENODtbTableFieldExists("GraphAutomaticMinimum", 0) Then
                .GraphAutomaticMinimum = table.ELVENODtbTableRecordSet("GraphAutomaticMinimum")
              Else
                .GraphAutomaticMinimum = False
              End If
              If table.ELVENODtbTableFieldExists("GraphAutomaticMaximum", 0) Then
                .GraphAutomaticMaximum = table.ELVENODtbTableRecordSet("GraphAutomaticMaximum")
              Else
                .GraphAutomaticMaximum = False
              End If

              ' The Name column becomes the factory variable name. The addressing switch below
              ' uses it to choose factory-variable addressing on ELF-oriented devices.
              .VarAddressAndSize.VarSource.FactoryName = table.ELVENODtbTableRecordSet("Name")
              .CustomDescription = table.ELVENODtbTableRecordSet("Desc")
              .UMisEn = table.ELVENODtbTableRecordSet("UnitEn")

              Dim g1, o1, g2, o2, g3, o3 As Double
              g1 = ParseDouble(table.ELVENODtbTableRecordSet("G1"))
              o1 = ParseDouble(table.ELVENODtbTableRecordSet("O1"))
              g2 = ParseDouble(table.ELVENODtbTableRecordSet("G2"))
              o2 = ParseDouble(table.ELVENODtbTableRecordSet("O2"))
              ' The third gain and offset default to 1 and 0 when their columns are absent. A
              ' stored pair of 0 and 0 is also turned into 1 and 0.
              g3 = 1 : o3 = 0
              If table.ELVENODtbTableFieldExists("G3", 0) Then g3 = ParseDouble(table.ELVENODtbTableRecordSet("G3"))
              If table.ELVENODtbTableFieldExists("O3", 0) Then o3 = ParseDouble(table.ELVENODtbTableRecordSet("O3"))
              If g3 = 0 And o3 = 0 Then
                g3 = 1
                o3 = 0
              End If
              .CustomScaling = New ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0)

              ' The stored default value is also the bit index fallback when the caller lists
              ' BitIndex as a missing field.
              .CustomDatoDefaultInBinario_positivo = table.ELVENODtbTableRecordSet("Default")
              .RepresentationAndControlType = table.ELVENODtbTableRecordSet("DataType")
              If table.ELVENODtbTableFieldExists("SourceVarType", 0) Then
                .DtbELFVarType = table.ELVENODtbTableRecordSet("SourceVarType")
              Else
                .DtbELFVarType = 0
              End If
              .BitSequence = table.ELVENODtbTableRecordSet("BitSequence")
              If missingFields.Contains("BitIndex") Then
                .BitIndex = CLng(.CustomDatoDefaultInBinario_positivo)
              Else
                .BitIndex = CLng(Val(table.ELVENODtbTableRecordSet("BitIndex")))
              End If
              Dim redAlertList, yellowAlertList, okList As String
              redAlertList = ""
              yellowAlertList = ""
              okList = ""
              If table.ELVENODtbTableFieldExists("RedAlertRanges", 0) Then redAlertList = table.ELVENODtbTableRecordSet("RedAlertRanges")
              If table.ELVENODtbTableFieldExists("YellowAlertRanges", 0) Then yellowAlertList = table.ELVENODtbTableRecordSet("YellowAlertRanges")
              If table.ELVENODtbTableFieldExists("OkRanges", 0) Then okList = table.ELVENODtbTableRecordSet("OkRanges")
              ' Missing range columns are passed as empty strings, so every control gets all three
              ' range lists set.
              .SetRangeValuesFromStrings(redAlertList, yellowAlertList, okList)


              If table.ELVENODtbTableFieldExists("CommandEnable", 0) Then
                .CommandEnabled = table.ELVENODtbTableRecordSet("CommandEnable")
              Else
                .CommandEnabled = False
              End If
              If table.ELVENODtbTableFieldExists("CommandValue_ON", 0) Then
                .CommandValue_ON = table.ELVENODtbTableRecordSet("CommandValue_ON")
              Else
                .CommandValue_ON = ""
              End If
              If table.ELVENODtbTableFieldExists("CommandValue_OFF", 0) Then
                .CommandValue_OFF = table.ELVENODtbTableRecordSet("CommandValue_OFF")
              Else
                .CommandValue_OFF = ""
              End If
              ' Both branches leave CommandSizeIsDefined False, whether or not the image type
              ' column exists.
              If table.ELVENODtbTableFieldExists("CommandImage_Type", 0) Then
                .CommandImage_Type = table.ELVENODtbTableRecordSet("CommandImage_Type")
                .CommandSizeIsDefined = False
              Else
                .CommandImage_Type = 0
                .CommandSizeIsDefined = False
              End If
              If table.ELVENODtbTableFieldExists("CommandShortCut", 0) Then
                .CommandShortCutIndex = Val(table.ELVENODtbTableRecordSet("CommandShortCut"))
              Else
                .CommandShortCutIndex = 0
              End If


              Dim ControlRepresentationType As Integer
              ' A low byte of exactly 1 is dropped, for example 769 Mod 256 = 1 gives 768. Values
              ' whose low byte is anything else are unchanged.
              ControlRepresentationType = .RepresentationAndControlType Mod 256
              If ControlRepresentationType = 1 Then
                .RepresentationAndControlType -= 1
              End If

              Select Case .tipo
                Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                  .RepresentationAndControlType = 512
                Case CtrlTypeEnum.CTRL_TIPO_MEM
                  ' The controlStep bits are tested in a fixed order: 64, 4, 32, 8, 16. The first
                  ' set bit decides. For example, a step of 12 has bits 4 and 8 set, and bit 4 is
                  ' tested first, giving 512.
                  If (controlStep And 64L) <> 0 Then
                    Select Case .VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                      Case 4, 8
                        .RepresentationAndControlType = 0
                      Case Else
                        .RepresentationAndControlType = 512
                    End Select
                  ElseIf (controlStep And 4L) <> 0 Then
                    .RepresentationAndControlType = 512
                  ElseIf (controlStep And 32L) <> 0 Then
                    .RepresentationAndControlType = 1280
                  ElseIf (controlStep And 8L) <> 0 Then
                    .RepresentationAndControlType = 768
                  ElseIf (controlStep And 16L) <> 0 Then
                    .RepresentationAndControlType = 1024
                  Else
                    ' With no flag bits set, source type 3 chooses by size (4 or 8 gives 0,
                    ' anything else 512). Other source types give 256 if the current value is
                    ' signed, otherwise 0.
                    If .DtbELFVarType = 3 Then
                      Select Case .VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                        Case 4, 8
                          .RepresentationAndControlType = 0
                        Case Else
                          .RepresentationAndControlType = 512
                      End Select
                    Else
                      If IsSigned(.RepresentationAndControlType) Then
                        .RepresentationAndControlType = 256
                      Else
                        .RepresentationAndControlType = 0
                      End If
                    End If
                  End If
                Case Else
                  ' Types other than MEM and MEMDUMP keep their stored representation unless it is
                  ' signed, in which case it becomes 256.
                  If IsSigned(.RepresentationAndControlType) Then
                    .RepresentationAndControlType = 256
                  End If
              End Select

              ' Whatever the path above, a final value of 1536 is turned into 0.
              If .RepresentationAndControlType = 1536 Then
                .RepresentationAndControlType = 0
              End If
              If table.ELVENODtbTableRecordSet("Format") <> "" Then
                .CustomFormat = table.ELVENODtbTableRecordSet("Format")
              Else
                .CustomFormat = ""
              End If

              Select Case .tipo
                Case CtrlTypeEnum.CTRL_TIPO_POT
                  Try
                    ' CULng throws on negative or too-large limits. The exception is only logged,
                    ' so the limit keeps the value the new control started with.
                    .PotLimMaxCustom_NOT_scaled = CULng(ParseDouble(table.ELVENODtbTableRecordSet("LimMax")))
                  Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                  End Try
                  Try
                    .PotLimMinCustom_NOT_scaled = CULng(ParseDouble(table.ELVENODtbTableRecordSet("LimMin")))
                  Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                  End Try
                  .PotSliderID = table.ELVENODtbTableRecordSet("Led")
                  ' A stored slider ID of 0 is replaced by 7.
                  If .PotSliderID = 0 Then
                    .PotSliderID = 7
                  End If
                Case CtrlTypeEnum.CTRL_TIPO_LED
                  ' LED controls read the same LimMax and LimMin columns into their own limits,
                  ' plus bounds and colour. Every other non-POT type stores LimMax and LimMin as
                  ' scaled text-control limits.
                  .LedLimMaxIng = ParseDouble(table.ELVENODtbTableRecordSet("LimMax"))
                  .LedLimMinIng = ParseDouble(table.ELVENODtbTableRecordSet("LimMin"))
                  .LowerBound = table.ELVENODtbTableRecordSet("LowerBound")
                  .UpperBound = table.ELVENODtbTableRecordSet("UpperBound")
                  .LedColorID = table.ELVENODtbTableRecordSet("Led")
                Case Else
                  .Custom_TEXTCONTROL_LimMaximum_ING_scaled = ParseDouble(table.ELVENODtbTableRecordSet("LimMax"))
                  .Custom_TEXTCONTROL_LimMinimum_ING_scaled = ParseDouble(table.ELVENODtbTableRecordSet("LimMin"))
              End Select

              .CustomPotSpedDefaultSeDisab = Val(table.ELVENODtbTableRecordSet("SendDefaultIfDis"))
              ' If the property reads 0 while the column holds a nonzero number, the column is
              ' overwritten with the property's value, so the record and the control agree.
              If .CustomPotSpedDefaultSeDisab = 0 And CShort(Val(table.ELVENODtbTableRecordSet("SendDefaultIfDis"))) <> CShort(0) Then
                table.ELVENODtbTableRecordSet("SendDefaultIfDis") = .CustomPotSpedDefaultSeDisab
              End If
              ' When an optional column is absent, its default is applied and also written into
              ' the current record as a string with a '.' separator. The same pattern is used for
              ' SamplingType, LedSize, CommandSize and CommandHue.
              If hasSamplingIntervalField Then
                .MinimumSamplingIntervalInSeconds = Val(table.ELVENODtbTableRecordSet("MinimumSamplingInterval"))
              Else
                .MinimumSamplingIntervalInSeconds = 0
                table.ELVENODtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_decimali_significativi(.MinimumSamplingIntervalInSeconds, 10, ".")
              End If
              If hasSamplingTypeField Then
                .SamplingType = CInt(Val(table.ELVENODtbTableRecordSet("SamplingType")))
              Else
                .SamplingType = LandaVik.LorneNex.SamplingTypes.OnEveryStoreIfActive
                table.ELVENODtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(.SamplingType, 10, ".")
              End If
              If hasLedSizeField Then
                .LedOrGaugeOrCustomControlSize = Val(table.ELVENODtbTableRecordSet("LedSize"))
              Else
                .LedOrGaugeOrCustomControlSize = 27
                table.ELVENODtbTableRecordSet("LedSize") = NUM_to_STRINGA_decimali_significativi(.LedOrGaugeOrCustomControlSize, 10, ".")
              End If


              'verificare esistenza campo database
              If table.ELVENODtbTableFieldExists("CustomSliderManagement", 0) Then
                .CustomSliderManagement = (CShort(Val(table.ELVENODtbTableRecordSet("CustomSliderManagement"))) <> CShort(0))
              End If


              If table.ELVENODtbTableFieldExists("SliderEnabled", 0) Then
                .SliderEnabled = CShort(Val(table.ELVENODtbTableRecordSet("SliderEnabled"))) <> 0
              End If
              If table.ELVENODtbTableFieldExists("SliderManualDisabling", 0) Then
                .SliderNonAutomaticDisabling = CShort(Val(table.ELVENODtbTableRecordSet("SliderManualDisabling"))) <> 0
              End If
              If table.ELVENODtbTableFieldExists("SliderMaximumPercentageChange", 0) Then
                .SliderMaximumPercentageChange = CInt(Val(table.ELVENODtbTableRecordSet("SliderMaximumPercentageChange")))
              End If
              If table.ELVENODtbTableFieldExists("SliderChangeImmediatelyApplied", 0) Then
                .SliderChangeInstantlyApplied = CShort(Val(table.ELVENODtbTableRecordSet("SliderChangeImmediatelyApplied"))) <> CShort(0)
              End If

              Select Case .tipo
                Case CtrlTypeEnum.CTRL_TIPO_GAUGE 'Gauge
                  If hasGaugeXmlField Then
                    Dim GaugeDataInXMLencoded As String = table.ELVENODtbTableRecordSet("Gauge")
                    ' The Gauge column is Base64 text holding UTF-8 XML. The decoding runs before
                    ' the Try, so a malformed Base64 value propagates out of this function, while
                    ' XML reading errors are caught.
                    Dim bytes() As Byte = System.Convert.FromBase64String(GaugeDataInXMLencoded)
                    Dim GaugeDataInXML As String = System.Text.Encoding.UTF8.GetString(bytes)
                    Try
                      Dim xmlSR As New System.IO.StringReader(GaugeDataInXML)
                      Dim myDS As New Data.DataSet()
                      myDS.ReadXml(xmlSR)
                      If myDS.Tables.Contains("Gauge") Then
                        ' Gauge settings are applied only when the XML has a Gauge table with
                        ' exactly one row. Otherwise the size and gauge values from earlier stay
                        ' in place.
                        If myDS.Tables("Gauge").Rows.Count = 1 Then
                          .LedOrGaugeOrCustomControlSize = myDS.Tables("Gauge").Rows(0).Item("GaugeSize")
                          .GaugeRequestedDivider = myDS.Tables("Gauge").Rows(0).Item("GaugeDivider")
                          .GaugeDelay = ValVirgoleDouble(myDS.Tables("Gauge").Rows(0).Item("GaugeDelay"), False)
                          .GaugeMajor = ValVirgoleDouble(myDS.Tables("Gauge").Rows(0).Item("GaugeMajor"), False)

                          ' The extra gauge settings are read only when ExtendedGaugeEnabled is on
                          ' and the column exists. Otherwise they fall back to not
                          ' user-changeable, a linear type and the left-to-right-bottom
                          ' orientation.
                          If myDS.Tables("Gauge").Columns.Contains("GaugeAllowUserChange") And ExtendedGaugeEnabled = True Then
                            .Gauge_AllowUserChange = myDS.Tables("Gauge").Rows(0).Item("GaugeAllowUserChange")
                          Else
                            .Gauge_AllowUserChange = False
                          End If

                          If myDS.Tables("Gauge").Columns.Contains("GaugeType") And ExtendedGaugeEnabled = True Then
                            .GaugeType = myDS.Tables("Gauge").Rows(0).Item("GaugeType")
                          Else
                            .GaugeType = CtrlWinClass.GaugeTypeEnum.GaugeType_Linear
                          End If
                          If myDS.Tables("Gauge").Columns.Contains("GaugeOrientation") And ExtendedGaugeEnabled = True Then
                            .GaugeOrientation = myDS.Tables("Gauge").Rows(0).Item("GaugeOrientation")
                          Else
                            .GaugeOrientation = CtrlWinClass.GaugeOrientationEnum.GaugeOrientation_Left_to_right_bottom
                          End If
                        End If
                      End If
                    Catch ex As Exception
                    End Try
                  Else
                    ' Tables without the XML gauge column keep divider, delay and major in
                    ' separate optional columns, and each one defaults to 0 when absent.
                    If hasGaugeDividerField Then
                      .GaugeRequestedDivider = Val(table.ELVENODtbTableRecordSet("GaugeDivider"))
                    Else
                      .GaugeRequestedDivider = 0
                    End If
                    If hasGaugeDelayField Then
                      .GaugeDelay = ValVirgoleDouble(table.ELVENODtbTableRecordSet("GaugeDelay"), False)
                    Else
                      .GaugeDelay = 0.0#
                    End If
                    If hasGaugeMajorField Then
                      .GaugeMajor = ValVirgoleDouble(table.ELVENODtbTableRecordSet("GaugeMajor"), False)
                    Else
                      .GaugeMajor = 0.0#
                    End If
                  End If
                Case Else
              End Select

              Select Case .tipo
                Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                  ' Gauges are clamped to a size of 130–500, a divider and major of 0–10,000,000,
                  ' and a delay of 0–1. Every other type is clamped to a size of 15–300, so the
                  ' LedSize default of 27 is kept.
                  If .LedOrGaugeOrCustomControlSize < 130 Then
                    .LedOrGaugeOrCustomControlSize = 130
                  ElseIf .LedOrGaugeOrCustomControlSize > 500 Then
                    .LedOrGaugeOrCustomControlSize = 500
                  End If

                  If .GaugeRequestedDivider < 0.0# Then
                    .GaugeRequestedDivider = 0.0#
                  ElseIf .GaugeRequestedDivider > 10000000 Then
                    .GaugeRequestedDivider = 10000000
                  End If

                  If .GaugeDelay < 0.0# Then
                    .GaugeDelay = 0.0#
                  ElseIf .GaugeDelay > 1.0# Then
                    .GaugeDelay = 1.0#
                  End If

                  If .GaugeMajor < 0.0# Then
                    .GaugeMajor = 0.0#
                  ElseIf .GaugeMajor > 10000000 Then
                    .GaugeMajor = 10000000
                  End If
                Case Else
                  If .LedOrGaugeOrCustomControlSize < 15 Then
                    .LedOrGaugeOrCustomControlSize = 15
                  ElseIf .LedOrGaugeOrCustomControlSize > 300 Then
                    .LedOrGaugeOrCustomControlSize = 300
                  End If
              End Select
              If hasCommandSizeField Then
                .CommandSize = Val(table.ELVENODtbTableRecordSet("CommandSize"))
              Else
                .CommandSize = 50
                table.ELVENODtbTableRecordSet("CommandSize") = NUM_to_STRINGA_decimali_significativi(.CommandSize, 10, ".")
              End If
              ' Command size is clamped to 15–300 whether it was read or defaulted.
              If .CommandSize < 15 Then
                .CommandSize = 15
              ElseIf .CommandSize > 300 Then
                .CommandSize = 300
              End If
              If hasCommandHueField Then
                ' The hue is read through CInt, so a fractional stored hue is rounded before the
                ' 0–360 clamp.
                .CommandHue = CInt(Val(table.ELVENODtbTableRecordSet("CommandHue")))
              Else
                .CommandHue = 0.0!
                table.ELVENODtbTableRecordSet("CommandHue") = NUM_to_STRINGA_decimali_significativi(.CommandHue, 10, ".")
              End If
              If .CommandHue < 0.0! Then
                .CommandHue = 0.0!
              ElseIf .CommandHue > 360.0! Then
                .CommandHue = 360.0!
              End If

              If .tipo = CtrlTypeEnum.CTRL_TIPO_TESTO Then 'Label

              Else 'tutti gli altri tipi
                ' The text that ExtractParenthesizedText returns from the title can override how
                ' the variable is addressed for memory and memory-dump controls. For example, if
                ' it returns "*12", the '*' is removed and 12 becomes the static table index.
                Dim innerText As String = ExtractParenthesizedText(.CustomTitle).Trim

                ' On ELF-oriented devices, a memory title starting with "0X" can give an absolute
                ' hex address, a table index, or a factory variable name. Other titles use the
                ' factory name first, then a non-negative TabAdr index, then no address.
                If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(.DbMisBasePuro_get()).ElfOriented Then
                  If .CustomTitle.ToUpper.StartsWith("0X") And (.tipo = CtrlTypeEnum.CTRL_TIPO_MEM Or .tipo = CtrlTypeEnum.CTRL_TIPO_MEMDUMP) Then
                    If innerText = "" Then 'valore esadecimale vero e proprio
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrSolverAbsElfV
                      .VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).SetAddress(ValEsa(.CustomTitle))
                    ElseIf IsNumeric(Microsoft.VisualBasic.Strings.Replace(innerText, "*", "")) Then
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrSolverIndexedVar
                      .VarAddressAndSize.VarSource.StaticTableIndex = CInt(Microsoft.VisualBasic.Strings.Replace(innerText, "*", ""))
                    Else
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrFactoryVar
                      .VarAddressAndSize.VarSource.FactoryName = innerText
                    End If
                  Else
                    If .VarAddressAndSize.VarSource.FactoryName <> "" Then
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrFactoryVar
                    Else
                      If .VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                        .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrSolverIndexedVar
                      Else
                        .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrNone
                      End If
                    End If
                  End If
                Else
                  ' On other devices a title containing "H(*" and ending with ")" is also
                  ' accepted. Non-numeric parenthesized text gives no address, and the factory
                  ' name is never used.
                  If (.CustomTitle.ToUpper.StartsWith("0X") Or (.CustomTitle.ToUpper.Contains("H(*") And .CustomTitle.EndsWith(")"))) And (.tipo = CtrlTypeEnum.CTRL_TIPO_MEM Or .tipo = CtrlTypeEnum.CTRL_TIPO_MEMDUMP) Then
                    If innerText = "" Then 'valore esadecimale vero e proprio
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrSolverAbsElfV
                      .VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).SetAddress(ValEsa(.CustomTitle))
                    ElseIf IsNumeric(Microsoft.VisualBasic.Strings.Replace(innerText, "*", "")) Then
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrSolverIndexedVar
                      .VarAddressAndSize.VarSource.StaticTableIndex = CInt(Microsoft.VisualBasic.Strings.Replace(innerText, "*", ""))
                    Else
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrNone
                    End If
                  Else
                    If .VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrSolverIndexedVar
                    Else
                      .VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.AddrNone
                    End If
                  End If
                End If

              End If

              ' A third gain and offset other than 1 and 0 forces AlignToDB on unless the caller
              ' asked to keep alignment as stored.
              If Not (g3 = 1 And o3 = 0) And keepAlignment = False Then
                .AlignToDB = True
              End If

              ' The window's object count grows once for each control that is built, labels
              ' included.
              DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1

              ' Dictionary.Add throws if two rows share the same ID. The exception propagates out,
              ' and no further rows are processed.
              controls.Add(.ID, newControl)

            End With
          Case Else

        End Select
        table.ELVENODtbTableRecordsMoveNext()
      Loop
    End If

    ' Reached only after every record has been read without an unresolved device.
    result = True

    Return result

  End Function

End Module
End Namespace
