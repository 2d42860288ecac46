' Rebuilds the device grid from the shared deviceListDataSet "Devices" table. It rebuilds the
' columns first, then turns each kept table row into one grid row and applies the search text
' last. Each row's DeviceIndexColumn holds the row's position in "Devices".
' MacroAggiornaListaDevice reads that value back to find the previously active device, and the
' index-based getters use it too.
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports LandaVik.VersionModule

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo

    ''' <summary>
    ''' Rebuilds the device grid from the device list: one row per device (one per CAN id of a
    ''' multi-device when multiDeviceEnabled), leaving out devices older than minVersion and, for a
    ''' calibration category, devices with no calibration of it. The search text then hides the rows
    ''' it does not match.
    ''' </summary>
    Private Sub AggiornaListaDeviceSuperGrid(ByVal grid As SuperGridControl, ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal devicelistmenu As DataSet, ByVal langString As String, ByVal multiDeviceEnabled As Boolean, ByVal searchText As String, ByVal visibleColumnsList As List(Of String), ByVal calibrationCategory As SoftwareCategory, ByVal minVersion As ECTVersion)
        ' Sixteen slots, indexes 0 to 15, one for each index argument that BuildDeviceGridColumns
        ' takes.
        Dim indexes(15) As Integer
        BuildDeviceGridColumns(grid, devicelistmenu, langString, visibleColumnsList, indexes(0), indexes(1), indexes(2), indexes(3), indexes(4), indexes(5), indexes(6), indexes(7), indexes(8), indexes(9), indexes(10), indexes(11), indexes(12), indexes(13), indexes(14), indexes(15))
        ' The columns have already been rebuilt at this point. Without a Devices table, no rows
        ' are added.
        If deviceListDataSet Is Nothing OrElse Not deviceListDataSet.Tables.Contains("Devices") Then Return
        Dim devices As DataTable = If(multiDeviceEnabled, ExpandMultiDeviceRows(deviceListDataSet.Tables("Devices")), deviceListDataSet.Tables("Devices"))
        For position As Integer = 0 To devices.Rows.Count - 1
            Dim device As DataRow = devices.Rows(position)
            ' Expanded multi-device rows carry OriginalDeviceIndex, so every expanded row of one
            ' device points back to the same "Devices" row. The getters below need that original
            ' position, not the loop position.
            Dim index As Integer = If(devices.Columns.Contains("OriginalDeviceIndex"), CInt(device("OriginalDeviceIndex")), position)
            ' Val turns empty or non-numeric text into 0. For example, fields "3", "1", "" and ""
            ' give version 3.1.0.0.
            Dim version As New ECTVersion(CInt(Val(StringaNonNull(device, "Version_Major"))), CInt(Val(StringaNonNull(device, "Version_Minor"))), CInt(Val(StringaNonNull(device, "Version_Build"))), CInt(Val(StringaNonNull(device, "Version_Revision"))))
            If VersioneMinore_COMPLETA(version, minVersion) Then Continue For
            ' A device with children is kept even with no editable calibration. A childless device
            ' is dropped when the smaller of its editable and descriptor counts is 0.
            If calibrationCategory <> SoftwareCategory.NotACalibration AndAlso CInt(Val(StringaNonNull(device, "ChildrenCount"))) <= 0 AndAlso
                GetMaxOnLineAndOffLineEditableCalibrationCountOfThisCategory(calibrationCategory, index) = 0 Then Continue For

            ' Multi-device rows take their application IDs from the multi-device getters. Kernel
            ' IDs use the same getters in both cases.
            Dim row As GridRow = grid.PrimaryGrid.NewRow()
            Dim multiDevice As Boolean = GetDevice_MultiDevice(index)
            Dim cells As New Dictionary(Of String, Object) From {
                {"ValueColumn", StringaNonNull(device, "DeviceName")},
                {"DeviceVersionColumn", StringaNonNull(device, ElfEstNameIndevices)},
                {"DeviceMultiIDColumn", ExtractMultiDeviceID(StringaNonNull(device, "DeviceName"))},
                {"DeviceIndexColumn", index},
                {"DescriptionColumn", StringaNonNull(device, "Description")},
                {"ToECU_IDAppColumn", If(multiDevice, GetDevice_ToEcu_App_CANK_Applied_Id_MultiDevice(index), GetDevice_ToEcu_App_CANK_Applied_Id(index))},
                {"IDAppColumn", If(multiDevice, GetDevice_App_CANK_Applied_Id_MultiDevice(index), GetDevice_App_CANK_Applied_Id(index))},
                {"LineAppColumn", MyRemotable32AgentInterfaceObj.ResetLineNameToAPossibleCase(StringaNonNull(device, "Line"))},
                {"BitRateAppColumn", StringaNonNull(device, "Applied_BitRate")},
                {"ToECU_IDKerColumn", GetDevice_ToEcu_Kernel_CANK_Applied_Id(index)},
                {"IDKerColumn", GetDevice_Kernel_CANK_Applied_Id(index)},
                {"LineKerColumn", MyRemotable32AgentInterfaceObj.ResetLineNameToAPossibleCase(StringaNonNull(device, "Line_Kernel"))},
                {"BitRateKerColumn", StringaNonNull(device, "Applied_BitRate_Kernel")},
                {"VersionColumn", version.Major & "." & version.Minor & "." & version.Build & "." & version.Revision}}
            ' A server line has no bit rate.
            If cells("LineAppColumn") = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.LineTypeServer) Then cells("BitRateAppColumn") = "-"
            ' The line names were already passed through ResetLineNameToAPossibleCase, so the
            ' server-name comparison sees the agent's form.
            If cells("LineKerColumn") = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.LineTypeServer) Then cells("BitRateKerColumn") = "-"
            ' A device with ChildrenCount 0, or an empty value that reads as 0, is usable.
            ' Otherwise FullyValidated must be true, and DBNull counts as false. A usable device
            ' gets the plain icon, and any other device gets the red one.
            Dim usable As Boolean = CInt(Val(StringaNonNull(device, "ChildrenCount"))) = 0 OrElse (Not IsDBNull(device("FullyValidated")) AndAlso CBool(device("FullyValidated")))
            If Not IsDBNull(device("Main")) AndAlso CBool(device("Main")) Then
                cells("ActiveColumn") = If(usable, My.Resources.DataContainer_MoveNextHS, My.Resources.DataContainer_MoveNextHS_red)
            Else
                cells("ActiveColumn") = If(usable, My.Resources.Sleep16t, My.Resources.Sleep16t_red)
            End If
            If Not IsDBNull(device("Encrypted")) AndAlso CBool(device("Encrypted")) Then
                ' DBNull in CP counts as false, so an encrypted device without CP shows the lock.
                cells("EncryptionColumn") = If(Not IsDBNull(device("CP")) AndAlso CBool(device("CP")), My.Resources.chiave, My.Resources.lock)
            Else
                cells("EncryptionColumn") = My.Resources.emptyimage
            End If
            For Each cell In cells
                ' Cells whose column is not in the grid are skipped. Their values are computed but
                ' never written.
                If grid.PrimaryGrid.Columns.Contains(cell.Key) Then row.Cells(cell.Key).Value = cell.Value
            Next
            grid.PrimaryGrid.Rows.Add(row)
        Next
        ' The search runs after every row is added, so it can hide any row just built.
        SearchDevice(grid, searchText)
    End Sub

End Class
End Namespace
