' Works through the first server node's communication object to check and read data from a device,
' and to confirm that a device selected in a grid can be reached. VerifyDeviceSignature reads 32
' bytes from the device in 4-byte blocks, derives an 8-character label and a checksum from them,
' and accepts the device when the checksum matches and the label has fixed start and end text, or
' when the user types the label. Each function first asks for the static table start address and
' gives up when that lookup fails. Messages and prompts appear only when
' DeviceSetupModule.IsOfflineMode is false.
Imports AppSession
Imports EcuInterfaceControl
Imports MenuData
Imports UiHelpers
Imports CalibrationUtilities

Namespace DeviceAuthentication
#Region "utilities"
Module DeviceVerifier
    ''' <summary>
    ''' Returns True only when the static table address is available, the checksum matches, and
    ''' either the label begins and ends with the fixed text or an online user re-enters the label
    ''' exactly; every other path returns False.
    ''' </summary>
    Public Function VerifyDeviceSignature(deviceName As String, startAddress As ULong, mapIndex As Integer) As Boolean
        Dim cancelled, readStatus, result As Boolean
        Dim address As ULong
        Dim byteIndex, retryCount As Short

        Dim userCode As String = ""
        ' Holds the bytes read from the device; indexes 0 to 31 are filled, four per successful
        ' read.
        Dim labelBytes(32) As Short
        Dim checksum As Short
        Dim readBuffer(-1) As Byte

        If (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, deviceName, False, True).IsOK) Then
            address = startAddress
            byteIndex = 0
            retryCount = 0
            ' Each successful 4-byte read advances both the index and the device address by 4 and
            ' resets the retry count; a failed read pauses 500 and retries the same address.
            While (byteIndex < 32)
                If (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(MainFormHelper.IsOnlineMode, deviceName, address, 4, readBuffer, readStatus) = 4) Then
                    retryCount = 0
                    ' Buffer elements 1 to 4, not 0 to 3, are the ones copied into the label
                    ' bytes.
                    labelBytes(byteIndex + 0) = readBuffer(1)
                    labelBytes(byteIndex + 1) = readBuffer(2)
                    labelBytes(byteIndex + 2) = readBuffer(3)
                    labelBytes(byteIndex + 3) = readBuffer(4)
                    byteIndex += 4
                    address = address + 4
                Else
                    GallaNor.TimeModule.msPause(500)
                    retryCount += 1
                    ' After 11 consecutive failures the loop ends early, and the positions not yet
                    ' read stay 0, so the checks below then run on partial data.
                    If (retryCount > 10) Then
                        Exit While
                    End If
                End If

            End While
            Dim labelText As String
            ' Each label character comes from the XOR of two fixed bytes; the eight pairs use 16
            ' distinct positions, and byte 13 is not among them.
            labelText = LandaVik.StringModule.ChrASCII(labelBytes(27) Xor labelBytes(1))
            labelText = labelText & LandaVik.StringModule.ChrASCII(labelBytes(4) Xor labelBytes(26))
            labelText = labelText & LandaVik.StringModule.ChrASCII(labelBytes(17) Xor labelBytes(10))
            labelText = labelText & LandaVik.StringModule.ChrASCII(labelBytes(23) Xor labelBytes(31))
            labelText = labelText & LandaVik.StringModule.ChrASCII(labelBytes(7) Xor labelBytes(19))
            labelText = labelText & LandaVik.StringModule.ChrASCII(labelBytes(30) Xor labelBytes(3))
            labelText = labelText & LandaVik.StringModule.ChrASCII(labelBytes(18) Xor labelBytes(21))
            labelText = labelText & LandaVik.StringModule.ChrASCII(labelBytes(15) Xor labelBytes(16))

            ' The checksum sums exactly the 16 bytes used for the label; the total is at most 16 *
            ' 255 = 4080, so the Short cannot overflow.
            checksum = labelBytes(27) + labelBytes(1) + labelBytes(4) + labelBytes(26)
            checksum = checksum + labelBytes(17) + labelBytes(10) + labelBytes(23) + labelBytes(31)
            checksum = checksum + labelBytes(7) + labelBytes(19) + labelBytes(30) + labelBytes(3)
            checksum = checksum + labelBytes(18) + labelBytes(21) + labelBytes(15) + labelBytes(16)

            ' Keeps the low byte and inverts it: a sum of &H1234 gives &H34 Xor &HFF = &HCB, which
            ' must equal byte 13.
            checksum = (checksum And 255) Xor &HFF

            If (labelBytes(13) <> checksum) Then
                If (Not DeviceSetupModule.IsOfflineMode) Then
                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 82, Nothing)
                End If
                result = False
            ElseIf ((Left(labelText, 4) = "SME1") And (Right(labelText, 4) = "P3WC")) Then
                result = True
            Else
                If (Not DeviceSetupModule.IsOfflineMode) Then
                    ' The prompt repeats until the typed code equals the decoded label; an empty
                    ' entry or a cancel returns False at once.
                    Do While (userCode <> labelText)
                        userCode = Trim(AppUtilities.ShowDataInputBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, 3, {" (Map:" & Str(mapIndex) & ")"}, "", "", cancelled, True))
                        If (userCode = "") Or cancelled Then
                            result = False
                            Return result
                        End If
                        ' Input is padded with spaces or cut to 8 characters and upper-cased to
                        ' match the label length: "ab" becomes "AB" followed by six spaces.
                        userCode = UCase(Left(userCode & Space(8), 8))
                    Loop
                Else
                    ' Offline there is no prompt, so a label without the fixed text is rejected.
                    result = False
                    Return result
                End If
                result = True
            End If
        Else
            If (Not DeviceSetupModule.IsOfflineMode) Then
                DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceName, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", False)
            End If
            result = False
        End If

        Return result
        'Check the label on the eeprom  without forcing the control.
        '===========================================================
    End Function
    ''' <summary>
    ''' Returns the software name read at address for length characters, or "" when either the
    ''' static table lookup or the read fails.
    ''' </summary>
    Public Function ReadSoftwareName(deviceName As String, address As ULong, length As Integer) As String
        Dim result As String = ""

        If (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, deviceName, False, True).IsOK) Then
            Dim softwareName As String = ""
            If (DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadSWNAmeString(MainFormHelper.IsOnlineMode, deviceName, address, length, softwareName) = True) Then
                result = softwareName
            Else
                result = ""
            End If
        Else
            result = ""
        End If

        Return result
    End Function

    ''' <summary>
    ''' Needs a selected row in grid, since SelectedRows(0) throws when none is selected. Returns
    ''' False at once for a device whose list row has children; otherwise it reads the device macros
    ''' and properties and returns True only when the static table address of the resulting device
    ''' name is available.
    ''' </summary>
    Public Function OpenDeviceConfiguration(grid As DataGridView, Optional IsMultiDelete As Boolean = False) As Boolean
        Dim result As Boolean = False
        'Restituisce true se viene eseguita l'inizializzazione
        '-----------------------------------------------------
        Dim deviceIndex As Integer

        deviceIndex = CInt(grid.Rows(grid.SelectedRows(0).Index).Cells("DeviceIndexColumn").Value)
        If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(deviceIndex).Item("ChildrenCount")) > 0 Then
            result = False
            GoTo lblExit
        End If

        ' This path keeps the multi-device suffix for the property read, while the macro read
        ' below gets the same path with that suffix removed.
        Dim deviceFileWithMultiDeviceSuffix As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(grid, grid.SelectedRows(0).Index)
        Dim deviceFileInRootENCRYPTED As String = ""


        Dim readFlag As Boolean
        Dim tableAddress As GallaNor.AddressS
        Dim deviceMACROS As DataSet
        Dim ret1 As Boolean
        Dim logToJSON As Boolean

        tableAddress = New GallaNor.AddressS
        tableAddress.Initialize()
        deviceMACROS = New DataSet
        readFlag = False

        ret1 = DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice,
                                                   deviceMACROS, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(deviceFileWithMultiDeviceSuffix),
                                                   readFlag, False, False, "", False, logToJSON, False, False, True)

        If (ret1) Then
            ' deviceFileInRootENCRYPTED starts empty and is the device name used for the address
            ' lookup and the error message below.
            DeviceCalibrationBridge.ReadDeviceProperties(deviceMACROS, logToJSON, deviceFileWithMultiDeviceSuffix, deviceFileInRootENCRYPTED)

            ' The address is queried only when the user answers Ok; otherwise tableAddress keeps
            ' the value set by Initialize.
            If MainFormHelper.AskResumeCommunication(False) = Microsoft.VisualBasic.MsgBoxResult.Ok Then
                tableAddress = DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, deviceFileInRootENCRYPTED, False, True)
            End If
        End If

        If (Not tableAddress.IsOK) Then
            ' IsMultiDelete is passed on to the communication error message.
            DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceFileInRootENCRYPTED, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", IsMultiDelete)
            result = False
        Else
            result = True
        End If
lblExit:

        Return result
    End Function

End Module
#End Region
End Namespace
