' Finds and selects a device row in a tree grid or a flat grid, using the device index and file
' name that are stored in settings under a section and key. It can also delete a group of those
' stored device settings, and it forwards a programming request with session-wide device objects
' added. Both selection routines scan the rows, select the first match, scroll it into view when
' it is visible and make it the current cell. The tree routine treats the top-level rows as
' ordered by ascending device ID. It can expand nodes to reach nested entries.
Namespace DeviceTools
Friend Module DeviceGridSelection

    Public Structure DeviceRecord
        Dim Index As Integer
        Dim Offset As UInt64
        Dim Length As UInt64
        Dim Label As String
        Dim FilePath As String
    End Structure

    Public CachedDataSet As DataSet
    Public LoadedDeviceId As String
    Public IsLoadedDeviceEncrypted As Boolean
    Public IsSelectionDone As Boolean
    Public IsRefreshPending As Boolean
    Public IsDeviceListReady As Boolean
    Public IsUpdateRequired As Boolean

    ''' <summary>
    ''' Looks first for a row that matches both the stored ID and the stored file name, expanding a
    ''' parent node when the target lies beneath it. If that fails, it expands the last row, when
    ''' its device has an ELF name, and matches on ID alone.
    ''' </summary>
    Public Sub SelectDeviceInTree(ByRef grid As AdvancedDataGridView.TreeGridView, ByVal section As String, ByVal key As String)
        Dim found As Boolean
        Dim deviceIndex As Integer
        Dim fileName As String
        Dim rowIndex As Integer
        Dim pass As Integer
        Dim deviceId As Integer
        Dim listIndex As Integer
        Dim childIndex As Integer
        Dim fullPath As String
        Dim elfName As String
        ' With no visible rows there is nothing to select, so the settings are not even read.
        If Constants.DeviceHelpers.CountVisibleRows(grid) = 0 Then Exit Sub
        deviceIndex = Constants.DeviceHelpers.GetDeviceIndexFromSetting(section, key)
        fileName = Constants.DeviceHelpers.GetSettingFileName(section, key)
        If deviceIndex >= 0 Then ' Prova a selezionare la famiglia del dispositivo ricercando dapprima nel filtro attivato, poi in tutto il DataGridView
            ' Repeats the row scan up to twice and stops as soon as a match is found, so the
            ' second pass scans again after any node expansion done in the first.
            For pass = 1 To 2
                For rowIndex = 0 To grid.Rows.Count - 1 ' pass=1 -> Prova a selezionare la famiglia del dispositivo ricercando nel filtro impostato
                    ' Prova a trovare la famiglia all'interno del Filtro 
                    listIndex = grid.Rows(rowIndex).Cells("DeviceIndexColumn").Value
                    ' DeviceIndexColumn holds a row position in the Devices table, not an ID; the
                    ' ID is read from the Devices row at that position.
                    deviceId = AppSession.DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(listIndex).Item("ID")
                    fullPath = AppSession.DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(grid, rowIndex)
                    ' Reaching the first row with a larger ID means the target, if nested, is a
                    ' child of the previous row. For example, with row IDs 3, 7 and 12 and a
                    ' target of 9, the children of the row with ID 7 are checked, and that row is
                    ' expanded if one of them has ID 9. The scan then ends without setting found.
                    If deviceId > deviceIndex Then ' Caso limite: dovrei usare ">=" ma se il disp. è un Family lo rileverei ricorsivamente nel blocco successivo; se fosse "=" e non è un family siamo qui perchè non è nel filtro impostato (se invece si è passati da qua con pass=2 allora vuol dire che non era nemmeno nel DataGridView)
                        If rowIndex > 0 Then
                            ' This Exit For leaves only the child loop; the Exit For that follows
                            ' ends the row scan. At row 0 there is no earlier row, so the scan
                            ' just ends.
                            For Each childNode As AdvancedDataGridView.TreeGridNode In grid.GetNodeForRow(grid.Rows(rowIndex - 1)).Nodes
                                childIndex = childNode.Cells(grid.Columns("DeviceIndexColumn").Index).Value
                                If CInt(AppSession.DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(childIndex).Item("ID")) = deviceIndex Then
                                    grid.GetNodeForRow(grid.Rows(rowIndex - 1)).Expand()
                                    Exit For
                                End If
                            Next
                        End If
                        Exit For
                    ElseIf deviceId = deviceIndex AndAlso System.IO.Path.GetFileName(fullPath).ToUpper = fileName.ToUpper Then
                        grid.Rows(rowIndex).Selected = True
                        If grid.Rows(rowIndex).Visible Then
                            ' Any exception from scrolling is swallowed, so the row still becomes
                            ' selected and current.
                            Try
                                grid.FirstDisplayedScrollingRowIndex = rowIndex
                            Catch
                            End Try
                            ' Makes the matched row the current row, keeping the horizontal scroll
                            ' position by using the first displayed column.
                            grid.CurrentCell = grid.Rows(rowIndex).Cells(grid.FirstDisplayedScrollingColumnIndex)
                        End If
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
        End If
        If found Then Exit Sub
        ' Cerco le Family nei nodi, non posso cercare un nome file, ma solo il ValueMember "ID"
        If grid.Rows.Count > 0 AndAlso (deviceIndex >= 0 And deviceIndex < AppSession.DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows.Count) Then
            rowIndex = grid.Rows.Count - 1
            childIndex = grid.Rows(rowIndex).Cells("DeviceIndexColumn").Value
            ' The last row's Devices entry decides the fallback: only when it has a non-empty ELF
            ' name is that row expanded and searched.
            elfName = CStr(AppSession.DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(childIndex).Item("ELFName")) ' file name ELF
            If elfName <> "" Then
                grid.GetNodeForRow(grid.Rows(rowIndex)).Expand()
                ' The upper bound is evaluated once, after the Expand call, so any rows the
                ' expansion added below the last row are included in the scan.
                For row As Integer = rowIndex To grid.Rows.Count - 1
                    ' The DeviceIndexColumn value is looked up through the Devices table, and the
                    ' resulting ID is compared with deviceIndex.
                    listIndex = grid.Rows(row).Cells("DeviceIndexColumn").Value
                    deviceId = AppSession.DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(listIndex).Item("ID")
                    fullPath = System.IO.Path.GetFileName(AppSession.DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(grid, row))
                    ' Family entries can be matched only by ID, so unlike the first scan this
                    ' comparison ignores the file name.
                    If deviceId = deviceIndex Then
                        grid.Rows(row).Selected = True
                        If grid.Rows(row).Visible Then
                            Try
                                grid.FirstDisplayedScrollingRowIndex = row
                            Catch ex As Exception
                            End Try
                            grid.CurrentCell = grid.Rows(row).Cells(grid.FirstDisplayedScrollingColumnIndex)
                        End If
                        found = True
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches the stored device key against the ValueColumn text of each row, ignoring case. It
    ''' selects and scrolls to the first match, as the tree routine does.
    ''' </summary>
    Public Sub SelectRowByValue(ByRef grid As DataGridView, ByVal section As String, ByVal key As String)
        Dim found As Boolean
        Dim rowIndex As Integer
        Dim deviceKey As String
        Dim listIndex As Integer
        Dim pass As Integer
        Dim deviceIndex As Integer
        deviceIndex = Constants.DeviceHelpers.GetDeviceIndexFromSetting(section, key)
        deviceKey = System.IO.Path.GetFileNameWithoutExtension(Constants.DeviceHelpers.GetSettingFileName(section, key))
        ' The stored file name, with its extension removed, is converted to the key form that is
        ' shown in ValueColumn before the comparison.
        deviceKey = AppSession.DeviceSetupModule.DevicesXml.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(deviceKey)
        ' The key lookups above run even when the stored index is negative, but then no row is
        ' scanned.
        If deviceIndex < 0 Then Exit Sub
        For pass = 1 To 2
            For rowIndex = 0 To grid.Rows.Count - 1
                listIndex = grid.Rows(rowIndex).Cells("DeviceIndexColumn").Value
                If CStr(grid.Rows(rowIndex).Cells("ValueColumn").Value).ToUpper = deviceKey.ToUpper Then
                    grid.Rows(rowIndex).Selected = True
                    If grid.Rows(rowIndex).Visible Then
                        Try
                            grid.FirstDisplayedScrollingRowIndex = rowIndex
                        Catch ex As Exception
                        End Try
                        grid.CurrentCell = grid.Rows(rowIndex).Cells(grid.FirstDisplayedScrollingColumnIndex)
                    End If
                    found = True
                    Exit For
                End If
            Next
            If found Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' For settingKey "Dev", six entries are deleted under deviceSection: Dev0, Dev0Name, Dev1,
    ''' Dev1Name, Dev and DevName.
    ''' </summary>
    Public Sub ClearDeviceSettings(ByVal deviceSection As String, ByVal settingKey As String)
        Dim index As Byte
        For index = 0 To 1
            ' Str puts a leading space before non-negative numbers, and Trim removes it, so the
            ' key becomes "Dev0" rather than "Dev 0".
            AppSession.DeviceSetupModule.DevicesXml.Cancella_Settaggi(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, deviceSection, settingKey & Trim(Str(index)), False) ' Cancella gli ID della Family dei subcode e i relativi nomi
            AppSession.DeviceSetupModule.DevicesXml.Cancella_Settaggi(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, deviceSection, settingKey & Trim(Str(index)) & "Name", False)
        Next
        AppSession.DeviceSetupModule.DevicesXml.Cancella_Settaggi(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, deviceSection, settingKey, False) ' Devo cancellare anche il "Number" che riporta l'indice numerico del dispositivo da selezionare nel programDataGridView alla selezione del filtro Family
        AppSession.DeviceSetupModule.DevicesXml.Cancella_Settaggi(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, deviceSection, settingKey & "Name", False) 'e quello che riporta il Name del device family, ovvero solo il nome
    End Sub

    ''' <summary>
    ''' A wrapper that supplies the session's remote device, agent, alternate device, connection
    ''' state bits and CRP output flag. It returns the callee's result unchanged.
    ''' </summary>
    Public Function RunOmniProgram(ByVal ownerForm As System.Windows.Forms.Form, ByVal enabled As Boolean, ByVal text1 As String, ByVal text2 As String, ByVal number As UInt32, ByVal text3 As String, ByVal code As Byte, ByRef hybrid As GallaNor.HybridData, ByVal text4 As String, ByVal category As LandaVik.LorneNex.SoftwareCategory, ByVal index As Integer, ByVal text5 As String, ByVal text6 As String, _
    ByVal instructions() As TalvaLor.Programming.Instruction, ByVal keyValues() As GallaNor.CommonModuleAC.KeyValue, ByVal mode As Integer, ByVal text7 As String, ByVal text8 As String, ByRef flag1 As Boolean, ByRef flag2 As Boolean) As Integer

        ' The argument order differs from this wrapper's own: instructions and keyValues move
        ' after the CRP flag, and the authorization bits go in just before mode.
        Return Constants.DeviceHelpers.ProgrammingContext.OmniProgram(ownerForm, AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.Remotable32Agent, AppSession.DeviceSetupModule.AlterDevice, enabled, text1, text2, number, text3, code, hybrid, text4, category, index, text5, text6, Authorization.AuthorizationBits.ConnectionState, mode, text7, text8, AppSession.DeviceSetupModule.CrpOutputEnabled, instructions, keyValues, flag1, flag2)

    End Function
End Module
End Namespace
