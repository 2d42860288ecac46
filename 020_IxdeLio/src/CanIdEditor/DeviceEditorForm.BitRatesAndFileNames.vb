' Copies the bit-rate choices from the form's combo boxes into the first row of the device
' dataset's CommunicationLineSettings table, and into CANLineSettings for some line types. It also
' keeps the last a2l file names of a device entry unchanged across an ELF selection. Both bit-rate
' methods read the line type from that same row, fall back to the RS232 name when the Line column
' is absent, and return at once unless the device database file is open and checked. A value is
' written only when the stored string differs from the new one. A real change is followed by
' GetDevicePropertiesMACRO and/or UpdateChangeFlagAndRefresh, so an unchanged selection triggers
' no refresh.
Imports LandaVik
Imports LandaVik.LorneNex
Imports IxdeLio.Generico

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits Form

    ''' <summary>
    ''' Works out BaudrateApp and DataBaudrateApp from the line type and the combo selections, then
    ''' stores them. Nothing at all is written while BitRate_App has no selection (SelectedIndex
    ''' -1).
    ''' </summary>
    Public Sub ApplyLineBitRates()


        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        '*******************************************************
        'Cerca Bit Rate Application nella maschera GUI per la riga N 3
        '*******************************************************

        Dim BaudrateApp As Integer
        Dim DataBaudrateApp As Integer
        Dim Line As String = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.RS232)
        If BitRate_App.SelectedIndex >= 0 Then
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                ' The settings live in the table's first row only, so Rows(0) must exist whenever
                ' the Line column does.
                Line = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line")
            End If

            ' A Line value that matches none of these cases leaves both rates at 0, and 0 is then
            ' stored in the BitRate and DataBitRate columns below.
            Select Case Line
                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.EthernetSocket)
                    If BitRate_App.SelectedIndex >= 0 Then
                        ' Val parses the leading number of the item text, so an item such as
                        ' "115200 bps" gives 115200, and text with no leading digits gives 0.
                        BaudrateApp = CInt(Val(BitRate_App.Items(BitRate_App.SelectedIndex).ToString))
                    Else
                        BaudrateApp = CInt(Val(BitRate_App.Items(BitRate_App.Items.Count - 1).ToString))
                    End If
                    ' Ethernet is the only line type here with a data rate separate from the
                    ' application rate; with no data-rate selection, the first list item is used.
                    If DataBitRate_App.SelectedIndex >= 0 Then
                        DataBaudrateApp = CInt(Val(DataBitRate_App.Items(DataBitRate_App.SelectedIndex).ToString))
                    Else
                        DataBaudrateApp = CInt(Val(DataBitRate_App.Items(0).ToString))
                    End If


                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.RS232)
                    If BitRate_App.SelectedIndex >= 0 Then
                        BaudrateApp = CInt(Val(BitRate_App.Items(BitRate_App.SelectedIndex).ToString))
                    Else
                        BaudrateApp = CInt(Val(BitRate_App.Items(BitRate_App.Items.Count - 1).ToString))
                    End If
                    DataBaudrateApp = BaudrateApp


                ' The bootloader line ignores the item text and maps the index to fixed rates. For
                ' example, index 2 gives 38400, and index 4 or higher falls through to 57600.
                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.BOOTLOADER)
                    Select Case BitRate_App.SelectedIndex
                        Case 0
                            BaudrateApp = 9600
                        Case 1
                            BaudrateApp = 19200
                        Case 2
                            BaudrateApp = 38400
                        Case 3
                            BaudrateApp = 57600
                        Case Else
                            BaudrateApp = 57600
                    End Select
                    DataBaudrateApp = BaudrateApp
                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CanDirect)
                    If BitRate_App.SelectedIndex >= 0 Then
                        BaudrateApp = CInt(Val(BitRate_App.Items(BitRate_App.SelectedIndex).ToString))
                    Else
                        BaudrateApp = CInt(Val(BitRate_App.Items(BitRate_App.Items.Count - 1).ToString))
                    End If
                    DataBaudrateApp = BaudrateApp

            End Select


            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
                ' The comparison is done on strings, so a stored "500" against a computed 500
                ' counts as unchanged, and nothing is written or refreshed.
                If CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate")) <> CStr(BaudrateApp) Then
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate") = CStr(BaudrateApp)
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Applied_BitRate") = CStr(BaudrateApp)
                    ' Applied_BitRate is written only together with BitRate, and the properties
                    ' are rebuilt after both columns hold the new value.
                    DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                    DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If
            End If

            ' This check is independent of the BitRate one, so a change to the data rate alone
            ' still rebuilds the properties and marks the device changed.
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate") Then
                If CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("DataBitRate")) <> CStr(DataBaudrateApp) Then
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("DataBitRate") = CStr(DataBaudrateApp)
                    DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                    DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If
            End If


            'Cerca Bit Rate CAN nella maschera GUI per la riga N4
            Select Case Line
                ' The CAN table mirrors the application rate for the RS232, Ethernet and CanDirect
                ' lines, but not for the bootloader. A change there is only flagged and refreshed,
                ' without GetDevicePropertiesMACRO.
                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.RS232), CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.EthernetSocket), CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CanDirect)
                    If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CANLineSettings") Then
                        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CANLineSettings").Columns.Contains("BitRate") Then
                            If CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CANLineSettings").Rows(0).Item("BitRate")) <> CStr(BaudrateApp) Then
                                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CANLineSettings").Rows(0).Item("BitRate") = CStr(BaudrateApp)
                                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                            End If
                        End If
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Stores only DataBitRate, reading the line type the same way ApplyLineBitRates does.
    ''' </summary>
    Public Sub ApplyDataBitRate()

        'LEGGE Bit rate durante l'Import e durante il Change del Combo

        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub

        Dim Line As String = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.RS232)
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
            Line = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line")
        End If

        Dim dataBaudRate As Integer 'Data BaudRate per CAN e Ethernet
        Select Case Line
            Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.EthernetSocket)
                If DataBitRate_App.SelectedIndex >= 0 Then
                    dataBaudRate = CInt(Val(DataBitRate_App.Items(DataBitRate_App.SelectedIndex).ToString))
                Else
                    dataBaudRate = CInt(Val(DataBitRate_App.Items(0).ToString))
                End If
            ' On these line types the data rate equals the application rate and is written by
            ' ApplyLineBitRates, except on the CAN FD line (Line_App index 3), the only one whose
            ' data-rate list is filled and shown. Any other line type leaves the rate at 0.
            Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.RS232), CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.BOOTLOADER), CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CanDirect)
                If Line_App.SelectedIndex <> 3 Then Exit Sub
                If DataBitRate_App.SelectedIndex >= 0 Then
                    dataBaudRate = CInt(Val(DataBitRate_App.Items(DataBitRate_App.SelectedIndex).ToString))
                Else
                    dataBaudRate = CInt(Val(DataBitRate_App.Items(0).ToString))
                End If
        End Select

        ' This uses the same write-if-different rule as ApplyLineBitRates. When both methods run
        ' with the same DataBitRate_App selection, whichever runs second finds the value already
        ' stored and does nothing.
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate") Then
            If CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("DataBitRate")) <> CStr(dataBaudRate) Then
                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("DataBitRate") = CStr(dataBaudRate)
                DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the file-name handling in initializing mode, then sets IxdeLioNewDeviceVersion to True
    ''' whether or not the ELF selection succeeded.
    ''' </summary>
    Private Sub ButtonLoadElf_Click(sender As Object, e As EventArgs) Handles ButtonLoadElf.Click
        ApplyDatabaseFileNames(True)
        SetECTClientSettingRegistryValue("IxdeLioNewDeviceVersion", True)
    End Sub

    ''' <summary>
    ''' Keeps the device entry's last a2l ini and output file names as they were before
    ''' SelectAndValidateElf, which is passed the Initializing flag unchanged. The names are
    ''' restored only when that call returns True.
    ''' </summary>
    Public Sub ApplyDatabaseFileNames(ByVal Initializing As Boolean)


        Dim CurIndex As Integer                                   'Indice nel dat file corrente
        Dim OldA2lIniFileName As String
        Dim OldOut2TxtFileName As String
        ' The index is captured before the selection so that the entry that was current at the
        ' start can be restored afterwards.
        CurIndex = DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice

        ' The old names must be read before the selection runs, because they are exactly what gets
        ' written back afterwards.
        With SharedVars.JalvaNoObj
            OldA2lIniFileName = .GetDtbLasta2lIniFileName(CurIndex)
            OldOut2TxtFileName = .GetDtbLasta2lOutputFileName(CurIndex)
        End With

        If SelectAndValidateElf(Initializing) Then

            With SharedVars.JalvaNoObj
                .SetDtbLasta2lIniFileName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, CurIndex, OldA2lIniFileName)
                .SetDtbLasta2lOutputFileName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, CurIndex, OldOut2TxtFileName)
                ' IndiceDevice is read again here. If the selection made another device current,
                ' that entry also receives the saved names; if the index is the same, these two
                ' calls simply repeat the writes above.
                .SetDtbLasta2lIniFileName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice, OldA2lIniFileName)
                .SetDtbLasta2lOutputFileName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice, OldOut2TxtFileName)

            End With
        End If
    End Sub

End Class
End Namespace
