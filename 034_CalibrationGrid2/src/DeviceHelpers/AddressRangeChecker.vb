Imports App.State
Imports GallaNor

''' <summary>
''' Checks, before an online step, that the calibration window's table is reachable: the line to the server is up, the
''' window's device is known to the communication object and, for a table with a password word (Parola_richiesta), its
''' working page has an address (the load sets it for such tables alone). The editor
''' calls the check under several names (before committing a vector, before writing, before opening the port of a
''' window, before programming a progressive table). On success the page counts as opened (pageOpened True); on
''' failure notReached tells whether the line itself was down.
''' </summary>
Module AddressRangeChecker

    Public Function VerifyCalibrationAddress(ByVal windowIndex As Integer, ByVal deviceName As String, ByVal memoryIndex As Integer, ByVal openerField As String, ByVal tableAddress As AddressS, ByRef notReached As Boolean, ByVal silent As Boolean, ByRef pageOpened As Boolean) As Boolean
        pageOpened = False
        notReached = False
        Dim comm As VallaLin.SyneBex = ApplicationState.Calibrations(windowIndex).ECTCommObj
        If comm Is Nothing OrElse Not comm.SCO_IlClientEstConnessoAlServer() Then
            notReached = True
            Return False
        End If
        If Not comm.DevIDVAR.ContainsKey(deviceName) Then Return False
        If ApplicationState.Calibrations(windowIndex).Parola_richiesta AndAlso (tableAddress Is Nothing OrElse tableAddress.ReadOnlyAddressValue = 0UL) Then Return False
        pageOpened = True
        Return True
    End Function

    Public Function OpenCalibrationPage(ByVal windowIndex As Integer, ByVal deviceName As String, ByVal memoryIndex As Integer, ByVal openerField As String, ByVal tableAddress As AddressS, ByRef notReached As Boolean, ByVal silent As Boolean, ByRef pageOpened As Boolean) As Boolean
        Return VerifyCalibrationAddress(windowIndex, deviceName, memoryIndex, openerField, tableAddress, notReached, silent, pageOpened)
    End Function

    Public Function ProvaAperturaPorto(ByVal windowIndex As Integer, ByVal deviceName As String, ByVal memoryIndex As Integer, ByVal openerField As String, ByVal tableAddress As AddressS, ByRef notReached As Boolean, ByVal silent As Boolean, ByRef pageOpened As Boolean) As Boolean
        Return VerifyCalibrationAddress(windowIndex, deviceName, memoryIndex, openerField, tableAddress, notReached, silent, pageOpened)
    End Function

    Public Function VerifyProgressiveTable(ByVal windowIndex As Integer, ByVal deviceName As String, ByVal memoryIndex As Integer, ByVal openerField As String, ByVal tableAddress As AddressS, ByRef notReached As Boolean, ByVal silent As Boolean, ByRef pageOpened As Boolean) As Boolean
        Return VerifyCalibrationAddress(windowIndex, deviceName, memoryIndex, openerField, tableAddress, notReached, silent, pageOpened)
    End Function

    ''' <summary>
    ''' Reads the block-data flag byte at flagAddress from the ECU: bit 0 asks for the value to be incremented, bit 1
    ''' marks a second block. False (both flags set, so the caller gives up) when the byte cannot be read.
    ''' </summary>
    Public Function CheckBlockDataFlags(ByVal windowIndex As Integer, ByVal deviceVariation As String, ByVal listCounter As Integer, ByVal mapField As String, ByVal flagAddress As AddressS, ByRef incrementValue As Boolean, ByVal privileged As Boolean, ByRef secondBlock As Boolean) As Boolean
        Dim bytes() As Byte = Nothing
        Dim ok As Boolean = CalibrationGrid2.CalibrationGridModule.ReadEcuMemoryChunked(windowIndex, ApplicationState.Calibrations(windowIndex).BasicCalibrationInfo.Devicename, flagAddress.ReadOnlyAddressValue, 1, 1, privileged, bytes)
        If Not ok OrElse bytes Is Nothing OrElse bytes.Length = 0 Then
            incrementValue = True
            secondBlock = True
            Return False
        End If
        incrementValue = (bytes(0) And 1) <> 0
        secondBlock = (bytes(0) And 2) <> 0
        Return True
    End Function

End Module
