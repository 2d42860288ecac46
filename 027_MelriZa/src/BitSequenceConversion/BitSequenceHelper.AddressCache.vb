Imports AppState
Imports App.Devices
Imports GallaNor
Imports LandaVik

Namespace BitSequenceConversion
Partial Module BitSequenceHelper

    ''' <summary>The four address caches (one per calibration category) start empty.</summary>
    Public Sub Initialize()
        Category1Entries = New AddressCacheEntry() {}
        Category2Entries = New AddressCacheEntry() {}
        Category3Entries = New AddressCacheEntry() {}
        Category4Entries = New AddressCacheEntry() {}
    End Sub

    ''' <summary>Every cached address is looked up again on its next read.</summary>
    Public Sub nPointerIndex_ResetAll()
        For Each cache As AddressCacheEntry() In {Category1Entries, Category2Entries, Category3Entries, Category4Entries}
            For i As Integer = 0 To UBound(cache)
                cache(i).IsEnabled = False
            Next
        Next
    End Sub

    ''' <summary>
    ''' The start address of a calibration (its memory-map row, by category and 1-based index) in a
    ''' device, read from the device's database through the device scanner and kept in the cache of
    ''' its category under device, descriptor and extension. AddressFound is False when the device
    ''' database cannot be read or holds no downloadable calibration of that category. The device is
    ''' asked on line while connected: off line the scanner clears the device's static-table start,
    ''' which the poll then misses. fromDialog (True from the channel dialog, False from the poll)
    ''' does not change the lookup.
    ''' </summary>
    Public Function ReadDeviceAddress(ByVal windowIndex As Integer, ByVal deviceFullPath As String, ByVal category As LorneNex.SoftwareCategory,
                                      ByVal descriptorName As String, ByVal extension As String, ByVal memoryMapIndex As Integer,
                                      ByVal deviceName As String, ByVal fromDialog As Boolean, ByVal windowTitle As String, ByRef AddressFound As Boolean) As AddressS
        Dim key As String = UCase(deviceName & "|" & descriptorName & "|" & extension & "|" & memoryMapIndex)
        Dim cache() As AddressCacheEntry
        Select Case category
            Case LorneNex.SoftwareCategory.MainCalibration : cache = Category1Entries
            Case LorneNex.SoftwareCategory.LearnCalibration : cache = Category2Entries
            Case LorneNex.SoftwareCategory.SetupCalibration : cache = Category3Entries
            Case Else : cache = Category4Entries
        End Select
        For i As Integer = 0 To UBound(cache)
            If cache(i).IsEnabled AndAlso cache(i).Key = key Then
                AddressFound = True
                Return CreateAddress(cache(i).Stamp)
            End If
        Next

        Dim result As New AddressS
        result.Initialize()
        AddressFound = False
        Dim ds As New DataSet
        Dim devFound, puroSB, fullSB, puroSBOnOff, fullSBOnOff As Boolean
        Dim formName As String = ""
        If MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(MdiController.RemoteDeviceManager, MdiController.RemoteAgent, MdiController.CurrentAlterDeviceMode, ds, ECTDeviceFunctions.CleanMultiDeviceSuffix(deviceFullPath), devFound, puroSB, fullSB, formName, False, puroSBOnOff, fullSBOnOff, False, True) Then
            result = MdiController.DeviceScanner.IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittoreDiCalibrazioneScaricabile(DisplayState.IsTooltipShown, MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore, deviceName, ds, category, memoryMapIndex)
            AddressFound = result.IsOK()
        End If
        If AddressFound Then
            Dim entry As New AddressCacheEntry With {.Key = key, .Value = windowTitle, .Order = windowIndex, .Stamp = result.ReadOnlyAddressValue, .IsEnabled = True}
            ReDim Preserve cache(cache.Length)
            cache(UBound(cache)) = entry
            Select Case category
                Case LorneNex.SoftwareCategory.MainCalibration : Category1Entries = cache
                Case LorneNex.SoftwareCategory.LearnCalibration : Category2Entries = cache
                Case LorneNex.SoftwareCategory.SetupCalibration : Category3Entries = cache
                Case Else : Category4Entries = cache
            End Select
        End If
        Return result
    End Function

End Module
End Namespace
