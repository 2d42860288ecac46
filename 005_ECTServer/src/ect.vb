' ECT gives an application access to devices reached through a remote communication server node.
' Through it the application can read and write channel variables, calibration values, raw memory
' and raw CAN frames. The constructors run InitializeServer, which finds server nodes, the
' database server and the agent, and loads the device list. Only when all of that succeeds does
' isInitialized become True; until then every device, connection and list method returns False or
' an empty string. ConnectECServer must then pick a node by IP and set currentNode, which device
' access relies on. Channel and calibration calls resolve the device through ResolveDeviceId,
' which caches one device DataSet keyed by file name and write time, build definitions in the
' shared onTheFlyChannels array, and read or write between LockServer and UnlockServer.
Option Explicit On

Public Class ECT

    ''' <summary>
    ''' Set on each ConnectECServer call to the assembly that made the call. Its GuidAttribute and
    ''' its file signature decide callerGuid.
    ''' </summary>
    Private callingAssembly As System.Reflection.Assembly
    ''' <summary>
    ''' Holds the GUID of the last connecting caller. It is empty when that assembly has no
    ''' GuidAttribute or fails ECTSCLibrary.Sig.CheckSignature. WriteMemoryArea and both
    ''' ReadMemoryArea overloads skip the authorization bit test only when it equals their fixed
    ''' GUID literal.
    ''' </summary>
    Private callerGuid As String
    ''' <summary>
    ''' Starts True in InitializeServer and can be changed through ForcestaticTableRead.
    ''' ResolveDeviceId passes it to Get_Properties_ByDeviceName only when a device DataSet is
    ''' (re)loaded, so a change affects the next load only.
    ''' </summary>
    Private forceStaticTableReadFlag As Boolean
    ''' <summary>
    ''' Per-operation locking switch. When True, LockServer and UnlockServer ask the current node to
    ''' lock and unlock around each public device call. When False, both return 1 with no remote
    ''' call. WriteReadCANMessage forces it True for its own duration.
    ''' </summary>
    Private lockForMeFlag As Boolean
    ''' <summary>
    ''' Tracks a lock held across calls through LockForMe_Permanent. It changes only when the node's
    ''' lock or unlock call returns 1, so it mirrors the last confirmed state.
    ''' </summary>
    Private lockForMePermanentFlag As Boolean
    ''' <summary>
    ''' Always Void; passed unchanged to MyRead_DEVICE_MACRO whenever a device DataSet is loaded.
    ''' </summary>
    Private ReadOnly alterDevice As LandaVik.LorneNex.AlterDeviceEnum = LandaVik.LorneNex.AlterDeviceEnum.Void

    ''' <summary>
    ''' Working set of channel or calibration definitions. Single-item requests rebuild it with one
    ''' slot, and array requests resize it to the number of names. ReadSingleChannel reads slot 0,
    ''' while ReadMultipleChannels and WriteChannels walk every slot, so its length must match the
    ''' names last initialized.
    ''' </summary>
    Private onTheFlyChannels() As TalvaLor.OnTheFlyChannel = New TalvaLor.OnTheFlyChannel(0) {}

    ''' <summary>
    ''' Per-device bookkeeping for one ReadMultipleChannels pass. RequestCount counts queued byte
    ''' requests. FirstIndex and LastIndex bound the device's contiguous slice of the 1-based
    ''' readBuffer, and IsReadable says whether that slice holds meaningful data. AnswerBaseCanId,
    ''' MaskCanId and ProtocolVersion feed the device descriptor built in ExecuteReadRequests. Only
    ''' AnswerBaseCanId is assigned in this class, so the other two keep their zero defaults.
    ''' </summary>
    Private Structure DeviceReadInfo
        Public FirstIndex As Integer
        Public LastIndex As Integer
        Public IsReadable As Boolean
        Public RequestCount As Integer
        Public ProtocolVersion As Byte
        Public AnswerBaseCanId As Integer
        Public MaskCanId As Integer
    End Structure

    ''' <summary>
    ''' Holds one ReadRequest per byte to read, filled from index 1 by AddReadRequest, and
    ''' readRequestCount is the last used index. ReadMultipleChannels resets both at the start of
    ''' every call.
    ''' </summary>
    Private readRequests() As ReadRequest
    Private readRequestCount As Integer
    ''' <summary>
    ''' Holds the bytes returned by the last window read, indexed from 1 to the number of byte
    ''' requests, with each device occupying the slice recorded in its DeviceReadInfo.
    ''' </summary>
    Private readBuffer() As AddressByte
    ''' <summary>
    ''' Scratch buffer reused by CopyReadData for each channel. Index 0 holds the byte count and
    ''' indexes from 1 on hold the channel's bytes, the layout handed to AssegnaValoreDaBuffer.
    ''' </summary>
    Private channelBuffer() As Byte = New Byte() {}

    'Lista delle richieste di lettura temporanee
    Private Structure ReadRequest
        Public DeviceName As String
        Public Address As UInt32
        ''' <summary>
        ''' Last byte address of the channel this byte belongs to, shared by all of that channel's
        ''' requests. A 4-byte channel at 0x1000 yields four requests with Address 0x1000 to 0x1003,
        ''' each with EndAddress 0x1003.
        ''' </summary>
        Public EndAddress As UInt32
    End Structure

    'Struttura per conservare informazioni temporanee sulla lettura
    Private Structure AddressByte
        ''' <summary>
        ''' CopyReadData finds a channel's first byte by matching Address and takes the following
        ''' entries as the rest. Entries of one channel must therefore stay adjacent and in address
        ''' order.
        ''' </summary>
        Public Address As UInt32
        Public Value As Byte
    End Structure

    ''' <summary>
    ''' Line names filled by GetAvailableLinesList during initialization and handed to
    ''' Get_Properties_ByDeviceName on each device load.
    ''' </summary>
    Private availableLines As List(Of String)
    ''' <summary>
    ''' Device list helper: it resolves any accepted form of a device name to an index, key and
    ''' path, reads registry device names and loads single device DataSets.
    ''' </summary>
    Private devicesXml As ECTDbClassLibrary.JalvaNo
    ''' <summary>
    ''' Candidate nodes returned by GetIps. ConnectECServer picks currentNode from this list by IP,
    ''' and InitializeServer stops when the list is empty.
    ''' </summary>
    Private serverNodes As List(Of VallaLin.IxraDex)
    ''' <summary>
    ''' Node chosen by ConnectECServer; it stays Nothing until a matching IP is found. Many private
    ''' routines test it and return False while it is Nothing. Others dereference it directly, so a
    ''' node must be chosen before channel lists, device flags or writes are used.
    ''' </summary>
    Private currentNode As VallaLin.IxraDex
    ''' <summary>
    ''' The database and agent objects come from initialization. deviceManagement goes to the device
    ''' list load and MyRead_DEVICE_MACRO. agent also goes to line listing and property reads.
    ''' </summary>
    Private deviceManagementStartStop As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass
    Private deviceManagement As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Private agentStartStop As Remotable32AgentStartStop.Remotable32AgentStartStopClass
    Private agent As Remotable32AgentInterface.IRemotable32AgentInterface
    ''' <summary>
    ''' Set by the first successful SCO_InitComunicazione in ConnectToNode and cleared by
    ''' DisconnectFromNode. It belongs to the ECT object, not to a node, and is passed into channel
    ''' initialization and CAN reads.
    ''' </summary>
    Private communicationInitialized As Boolean = False
    ''' <summary>
    ''' DataSet of the one device currently loaded, replaced whenever ResolveDeviceId sees a
    ''' different file name or write time. The XML list builders and channel initialization read
    ''' from it.
    ''' </summary>
    Private deviceDataSet As DataSet
    ''' <summary>
    ''' Flag returned by the last successful device load. When True, channel and calibration lists
    ''' keep only rows with Open=true.
    ''' </summary>
    Private openFilter As Boolean = False
    ''' <summary>
    ''' loadedDeviceFileName, loadedDeviceId and loadedDeviceFileTime form the cache key of
    ''' deviceDataSet. loadedDeviceId also selects the DevIDVAR entry used for byte order and as the
    ''' write target, so writes go to the device resolved last.
    ''' </summary>
    Private loadedDeviceFileName As String = ""
    Private loadedDeviceId As String = ""
    Private loadedDeviceFileTime As Date = Nothing
    ''' <summary>
    ''' Read from TabCan row 0 of the loaded device and passed to
    ''' SCO_Download_All_From_ECU_Memory_To_Base1_Buffer by ReadCanMemory.
    ''' </summary>
    Private lowSpeedDownload As Boolean = False
    ''' <summary>
    ''' Set only at the very end of InitializeServer; every device, connection and list method
    ''' checks it first.
    ''' </summary>
    Private isInitialized As Boolean = False
    ''' <summary>
    ''' Holds the message of the last caught exception or reported failure. It is never cleared, so
    ''' after a False return it may still describe an earlier failure.
    ''' </summary>
    Private lastError As String = ""

    ''' <summary>
    ''' Uses the caller name "ECT", the Bin folder under the ECT installation directory, no debug
    ''' file, and the XML and oscilloscope switches off.
    ''' </summary>
    Sub New()
        InitializeServer("ECT", IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin"), False, False, False)
    End Sub

    ''' <summary>
    ''' The overloads below differ only in how many of the three switches they pass; any switch left
    ''' out is False.
    ''' </summary>
    Sub New(ByVal debugfile As Boolean)
        InitializeServer("ECT", IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin"), debugfile, False, False)
    End Sub

    Sub New(ByVal debugfile As Boolean, ByVal OnlyExistingXML As Boolean)
        InitializeServer("ECT", IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin"), debugfile, OnlyExistingXML, False)
    End Sub

    Sub New(ByVal debugfile As Boolean, ByVal OnlyExistingXML As Boolean, ByVal OscilloscopeEnabled As Boolean)
        InitializeServer("ECT", IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT(""), "Bin"), debugfile, OnlyExistingXML, OscilloscopeEnabled)
    End Sub

    ''' <summary>
    ''' Lets a host supply its own application name and folder, which InitializeServer hands to
    ''' CheckECTDbServiceMain.
    ''' </summary>
    Sub New(ByVal callerApplicationName As String, ByVal callerApplicationFolder As String, ByVal debugfile As Boolean, ByVal OnlyExistingXML As Boolean, ByVal OscilloscopeEnabled As Boolean)
        InitializeServer(callerApplicationName, callerApplicationFolder, debugfile, OnlyExistingXML, OscilloscopeEnabled)
    End Sub

    ''' <summary>
    ''' Runs the startup steps in a fixed order: service check, node discovery, database server,
    ''' 32-bit agent, device list object, available lines, device list load. A failing step exits
    ''' early and leaves isInitialized False. Only the device list load sets lastError, so other
    ''' failures leave ErrorDescription as it was.
    ''' </summary>
    Private Sub InitializeServer(ByVal callerApplicationName As String, ByVal callerApplicationFolder As String, ByVal debugfile As Boolean, ByVal onlyExistingXml As Boolean, ByVal oscilloscopeEnabled As Boolean)

        If LandaVik.System.CheckECTDbServiceMain(callerApplicationName, callerApplicationFolder) = False Then Exit Sub

        ' These defaults are applied before any step can fail, so they hold even for an object
        ' that never initializes.
        forceStaticTableReadFlag = True
        lockForMeFlag = False

        ' The debugfile switch from the constructor is used only by GetIps.
        serverNodes = VallaLin.ECTCommunicationModule.GetIps(debugfile)

        If serverNodes.Count = 0 Then
            GallaNor.MessageModule.SendDebugMessage(0, "Server nodes list count = 0")
            Exit Sub
        End If

        ' inizializzo XML
        Dim rvalue As Boolean
        ' deviceManagementStartStop and deviceManagement are passed to the database server search
        ' and later to the device list load and MyRead_DEVICE_MACRO. A False result ends
        ' initialization.
        rvalue = ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(False, False, deviceManagementStartStop, deviceManagement) 'True = XML server started, False = no XML server
        If rvalue = False Then Exit Sub

        ' inizializzo 32 Agent
        rvalue = GallaNor.ECT32AgentLibrary.Inizializzazione32AgentRemoting(agentStartStop, agent) 'True = 32Ag server started, False = no 32Ag server
        ' The agent objects follow the same pattern; a False result also ends initialization
        ' before any device list is loaded.
        If rvalue = False Then Exit Sub

        devicesXml = New ECTDbClassLibrary.JalvaNo 'modular acces to device identification tables

        ' carico l'array contenente l'elenco delle linee disponibili
        VallaLin.ECTCommunicationModule.GetAvailableLinesList(agent, availableLines)

        ' A Nothing result counts as failure. onlyExistingXml and oscilloscopeEnabled from the
        ' constructor are used only here.
        If devicesXml.LoadDeviceListDataTableFromFileAndAddMultiDevice(deviceManagement, agent, LandaVik.LorneNex.AlterDeviceEnum.Void, GetMessageManagerName(), False, onlyExistingXml, oscilloscopeEnabled) Is Nothing Then
            lastError = "Unable to load devices XML"
            Exit Sub
        End If

        isInitialized = True
        ' Communication is not started here; the first ConnectECServer that finds a node does it
        ' through ConnectToNode.
        communicationInitialized = False 'inizializza la comunicazione alla prima connessione

    End Sub

    Public Function Version() As String

        ' Reports the version of the assembly containing ECT, not of the caller.
        Return Me.GetType.Assembly.GetName.Version.ToString

    End Function

    ''' <summary>
    ''' Only stores the flag; it takes effect at the next device DataSet load in ResolveDeviceId.
    ''' </summary>
    Public Property ForcestaticTableRead() As Boolean
        Get
            Return forceStaticTableReadFlag
        End Get
        Set(ByVal value As Boolean)
            forceStaticTableReadFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Holds one remote lock across calls, independently of LockForMe. Setting True calls
    ''' SCO_Client_LockForMe only when the lock is not already held, and setting False calls
    ''' SCO_Client_UnLockForMe only when it is. The flag changes only when that call returns 1, so a
    ''' refused request leaves it unchanged. currentNode is dereferenced without a check, so
    ''' ConnectECServer must have chosen a node first.
    ''' </summary>
    Public Property LockForMe_Permanent() As Boolean
        Get
            Return lockForMePermanentFlag
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                If lockForMePermanentFlag = False Then

                    If currentNode.ECTCommObj.SCO_Client_LockForMe() = 1 Then
                        lockForMePermanentFlag = True
                    End If

                End If

            Else
                If lockForMePermanentFlag = True Then

                    If currentNode.ECTCommObj.SCO_Client_UnLockForMe() = 1 Then
                        lockForMePermanentFlag = False
                    End If

                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Only stores the flag. LockServer and UnlockServer consult it on every public device call, so
    ''' a change applies from the next call on.
    ''' </summary>
    Public Property LockForMe() As Boolean
        Get
            Return lockForMeFlag
        End Get
        Set(ByVal value As Boolean)
            lockForMeFlag = value
        End Set
    End Property

    Public ReadOnly Property Initialized() As Boolean
        Get
            Return isInitialized
        End Get
    End Property

    Public ReadOnly Property ErrorDescription() As String
        Get
            Return lastError
        End Get
    End Property

    ''' <summary>
    ''' Identifies the caller, then connects to the first server node whose trimmed Server_IP equals
    ''' ip. The caller's GuidAttribute value becomes callerGuid, unless the assembly fails the
    ''' signature check, which clears it and makes the memory routines rely on the authorization
    ''' bits. ip itself is not trimmed, so an argument with surrounding spaces never matches.
    ''' Returns False when not initialized, when no node matches, or when ConnectToNode fails.
    ''' </summary>
    Public Function ConnectECServer(ByVal ip As String, Optional ByVal ClientNameModifier As String = "") As Boolean

        ' BUG 278526
        Dim ipExist As Boolean = False

        If (isInitialized = False) Then
            Return False
        End If

        ' GetCallingAssembly is evaluated here, so the caller is whoever invoked ConnectECServer;
        ' each call overwrites the previous result.
        callingAssembly = System.Reflection.Assembly.GetCallingAssembly
        Dim AttributeArray() As Object = callingAssembly.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)

        If AttributeArray.Length > 0 Then
            ' Late-bound read of GuidAttribute.Value; only the first attribute is used.
            callerGuid = AttributeArray(0).value
        Else
            callerGuid = ""
        End If

        Dim assemblyLocation As String = callingAssembly.Location

        If ECTSCLibrary.Sig.CheckSignature(callingAssembly.Location) = False Then
            callerGuid = ""
        End If

        ' Nodes whose ECTCommObj is Nothing are skipped. The first match becomes currentNode, and
        ' the method returns ConnectToNode's result without looking further.
        For Each Node As VallaLin.IxraDex In serverNodes

            If Not Node.ECTCommObj Is Nothing Then
                If Node.ECTCommObj.Server_IP.Trim = ip Then

                    ' BUG 278526
                    ipExist = True

                    currentNode = Node
                    Return ConnectToNode(currentNode, ClientNameModifier)
                End If
            End If

        Next

        ' BUG 278526
        If ipExist = False Then
            GallaNor.MessageModule.SendDebugMessage(0, ip + " is missing in the server nodes list")
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns DisconnectFromNode's result. currentNode is not cleared, and the next
    ''' ConnectECServer picks a node again.
    ''' </summary>
    Public Function DisconnectECServer() As Boolean

        If isInitialized = False Then Return False
        Return DisconnectFromNode()

    End Function

    ''' <summary>
    ''' forcereadparameter is passed to SCO_IlClientEstConnessoAlServer. The result is False when
    ''' not initialized or when no node was chosen.
    ''' </summary>
    Public Function IsConnectedToECServer(ByVal forcereadparameter As Boolean) As Boolean

        If isInitialized = False Then Return False
        Return IsClientConnected(forcereadparameter)

    End Function

    ''' <summary>
    ''' Returns the trimmed IP of the chosen node, or an empty string when not initialized, when no
    ''' node was chosen, or when the node has no communication object.
    ''' </summary>
    Public Function ServerIP() As String
        If isInitialized = False Then Return ""

        Dim node As VallaLin.IxraDex = currentNode

        If node Is Nothing Then
            Return ""
        End If
        If node.ECTCommObj Is Nothing Then
            Return ""
        End If

        Return node.ECTCommObj.Server_IP.Trim

    End Function

    ''' <summary>
    ''' Asks the chosen node whether its interface is attached. It returns False in the same cases
    ''' in which ServerIP returns an empty string.
    ''' </summary>
    Public Function IsELVENOInterfaceConnected() As Boolean
        If isInitialized = False Then Return False

        Dim node As VallaLin.IxraDex = currentNode

        If node Is Nothing Then
            Return False
        End If
        If node.ECTCommObj Is Nothing Then
            Return False
        End If

        Return node.ECTCommObj.SCO_InterfacciaCollegata()

    End Function

    ''' <summary>
    ''' This and the similar device calls below share one shape: check isInitialized, take the
    ''' per-call lock, run the private routine, release the lock, return its result. A refused lock
    ''' returns False without touching the device. Here the routine resolves the device and asks the
    ''' node for the static table start address.
    ''' </summary>
    Public Function ReadStaticTableAddress(ByVal DeviceName As String, ByRef address As Long) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = ReadStaticTableAddressInternal(DeviceName, address)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Builds a definition for the named channel in slot 0 and returns its address, byte size and
    ''' signed and float flags without reading the device.
    ''' </summary>
    Public Function ReadChannelAttributes(ByVal DeviceName As String, ByVal channelname As String, ByRef address As Long, ByRef Size As Integer, ByRef signedtype As Boolean, ByRef floattype As Boolean) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = ReadChannelAttributesInternal(DeviceName, channelname, address, Size, signedtype, floattype)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Reads one channel; result becomes its text form, or "#" on any failure.
    ''' </summary>
    Public Function ReadChannelValue(ByVal DeviceName As String, ByVal channelname As String, ByRef result As String) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = ReadChannelValueInternal(DeviceName, channelname, result)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Same read as ReadChannelValue but returns the numeric value, 0 on failure. For hexadecimal,
    ''' binary, bitwise and text channel types the numeric value is always 0.
    ''' </summary>
    Public Function ReadChannelDoubleValue(ByVal DeviceName As String, ByVal channelname As String, ByRef result As Double) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = ReadChannelDoubleValueInternal(DeviceName, channelname, result)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Reads several channels of one device in one window pass. channelname and result must have
    ''' equal lengths. A Nothing array makes the Length check throw, which is caught and reported
    ''' through lastError. The check runs before the lock, so a mismatch never locks the node.
    ''' </summary>
    Public Function ReadChannelValue(ByVal DeviceName As String, ByVal channelname() As String, ByRef result() As String) As Boolean
        If isInitialized = False Then Return False
        Try
            If channelname.Length <> result.Length Then
                Return False
            End If
        Catch ex As Exception
            lastError = ex.Message
            Return False
        End Try

        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = ReadChannelValuesInternal(DeviceName, channelname, result)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Numeric counterpart of the array overload above; results hold 0 for failed channels and for
    ''' text channels.
    ''' </summary>
    Public Function ReadChannelDoubleValue(ByVal DeviceName As String, ByVal channelname() As String, ByRef result() As Double) As Boolean
        If isInitialized = False Then Return False
        Try
            If channelname.Length <> result.Length Then
                Return False
            End If
        Catch ex As Exception
            lastError = ex.Message
            Return False
        End Try

        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = ReadChannelDoubleValuesInternal(DeviceName, channelname, result)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' The four calibration overloads differ only in which output is real. The other output is a
    ''' local dummy that the private routine fills and this method then discards.
    ''' </summary>
    Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String, ByRef stringResult As String) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim doubleEmpty As Double = 0
        Dim result As Boolean
        result = ReadCalibrationValueInternal(DeviceName, descriptorName, calibrationVariableName, stringResult, doubleEmpty)
        UnlockServer()
        Return result
    End Function

    Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName As String, ByRef doubleResult As Double) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim stringEmpty As String = ""
        Dim result As Boolean
        result = ReadCalibrationValueInternal(DeviceName, descriptorName, calibrationVariableName, stringEmpty, doubleResult)
        UnlockServer()
        Return result
    End Function

    ''' <summary>
    ''' There is no length check here. ReadMultipleChannels grows the result array, passed ByRef all
    ''' the way down, to the number of calibration names when the array is shorter.
    ''' </summary>
    Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName() As String, ByRef stringResult() As String) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim doubleEmpty() As Double = New Double() {}
        Dim result As Boolean
        result = ReadCalibrationValuesInternal(DeviceName, descriptorName, calibrationVariableName, stringResult, doubleEmpty)
        UnlockServer()
        Return result
    End Function

    Public Function ReadCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal calibrationVariableName() As String, ByRef doubleResult() As Double) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim stringEmpty() As String = New String() {}
        Dim result As Boolean
        result = ReadCalibrationValuesInternal(DeviceName, descriptorName, calibrationVariableName, stringEmpty, doubleResult)
        UnlockServer()
        Return result
    End Function

    ''' <summary>
    ''' Writes areasize bytes of buffer to the device, starting at address. Callers without the
    ''' fixed GUID need bit 2 of authorization byte 12. The chunk size and pause arguments pass
    ''' unchanged to WriteCAN_XBasedBuffer; the ranges in their names are not checked in this class.
    ''' </summary>
    Public Function WriteMemoryArea(ByVal DeviceName As String, ByVal address As ULong, ByVal areasize As Int32, ByVal buffer() As Byte, Optional ByVal maxSizeOfSingleWritingOperation_1to8 As Integer = 4, Optional ByVal pauseInMsBetweenTwoWritingOperations_0to1000 As Integer = 20) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False

        'se non sono autorizzato non posso lanciare il comando di scrittura
        If callerGuid <> "c25d7dcb-b13d-4c09-ae16-4e24013e8625" Then
            Dim authorizationFlags() As Byte = New Byte() {}

            ' The GUID test and this read happen after the lock is taken, so every rejecting path
            ' calls UnlockServer before returning. The Boolean result is ignored. If
            ' ReadAuthorizations returns before sizing the array because communication is not
            ' initialized, indexing the empty array throws, and the Catch turns that into a False
            ' return with lastError set.
            Call ReadAuthorizations(authorizationFlags)
            Try

                Dim authorizationByteIndex As Integer = 11
                Dim authorizationBit As Integer = 2
                ' The byte index is 11 + 1 = 12 and the bit range runs from 2 to 2, so a zero bit
                ' rejects the write. The single-line If runs both UnlockServer and Return only in
                ' that case.
                If GallaNor.MathModule.Valore_dei_bit(authorizationFlags(authorizationByteIndex + 1), authorizationBit, authorizationBit, False) = 0 Then UnlockServer() : Return False
            Catch ex As Exception
                lastError = ex.Message
                UnlockServer()
                Return False
            End Try
        End If

        Dim writeResult As Boolean
        writeResult = WriteMemoryAreaInternal(DeviceName, address, areasize, buffer, maxSizeOfSingleWritingOperation_1to8, pauseInMsBetweenTwoWritingOperations_0to1000)
        UnlockServer()
        Return writeResult
    End Function

    ''' <summary>
    ''' Reads areasize bytes starting at address. The gate matches the write gate but tests bit 0 of
    ''' byte 12 instead of bit 2, so read and write rights are separate.
    ''' </summary>
    Public Function ReadMemoryArea(ByVal DeviceName As String, ByVal address As ULong, ByVal areasize As UInteger, ByRef result() As Byte) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False

        'se non sono autorizzato non posso lanciare il comando di Read Memory Area
        If callerGuid <> "c25d7dcb-b13d-4c09-ae16-4e24013e8625" Then
            Dim authorizationFlags() As Byte = New Byte() {}

            Call ReadAuthorizations(authorizationFlags)
            Try

                Dim authorizationByteIndex As Integer = 11
                Dim authorizationBit As Integer = 0
                If GallaNor.MathModule.Valore_dei_bit(authorizationFlags(authorizationByteIndex + 1), authorizationBit, authorizationBit, False) = 0 Then UnlockServer() : Return False
            Catch ex As Exception
                lastError = ex.Message
                UnlockServer()
                Return False
            End Try
        End If

        Dim z As Boolean
        z = ReadMemoryAreaByAddress(DeviceName, address, areasize, result)
        UnlockServer()
        Return z
    End Function

    'Legge area di memoria da DeviceName (con o senza ELF) + channelname
    Public Function ReadMemoryArea(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String, ByVal areasize As UInteger, ByRef result() As Byte) As Boolean
        ' Like the address overload, but the start address comes from the named channel's
        ' definition. areasize alone decides how many bytes are read, whatever the channel's own
        ' size.
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False 'lock

        'se non sono autorizzato non posso lanciare il comando di Read Memory Area
        If callerGuid <> "c25d7dcb-b13d-4c09-ae16-4e24013e8625" Then
            Dim authorizationFlags() As Byte = New Byte() {}

            Call ReadAuthorizations(authorizationFlags)
            Try

                Dim authorizationByteIndex As Integer = 11
                Dim authorizationBit As Integer = 0
                If GallaNor.MathModule.Valore_dei_bit(authorizationFlags(authorizationByteIndex + 1), authorizationBit, authorizationBit, False) = 0 Then UnlockServer() : Return False
            Catch ex As Exception
                lastError = ex.Message
                UnlockServer()
                Return False
            End Try
        End If

        Dim z As Boolean
        z = ReadMemoryAreaByChannel(DeviceNameWithOrWithoutElf, channelname, areasize, result)
        UnlockServer()

        Return z

    End Function

    ''' <summary>
    ''' The simple write overloads drop the outOfRange, invalidFormat and invalidSize details. Use
    ''' the six-argument overload to learn why a value was rejected.
    ''' </summary>
    Public Function WriteChannelValue(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String, ByVal value As String) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = WriteChannelValueSimple(DeviceNameWithOrWithoutElf, channelname, value)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Writes several channels. values are matched to channelname by index, and all resulting bytes
    ''' are grouped into CAN writes in a single WriteChannels pass.
    ''' </summary>
    Public Function WriteChannelValue(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname() As String, ByVal value() As String) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = WriteChannelValuesSimple(DeviceNameWithOrWithoutElf, channelname, value)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Single-channel write with details. The three ByRef flags are reset to False, then set by
    ''' ConvertValueToHex to explain a rejection.
    ''' </summary>
    Public Function WriteChannelValue(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String, ByVal value As String, ByRef OutOfRange As Boolean, ByRef InvalidFormat As Boolean, ByRef InvalidVariableSize As Boolean) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = WriteChannelValueInternal(DeviceNameWithOrWithoutElf, channelname, value, OutOfRange, InvalidFormat, InvalidVariableSize)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Writes one calibration value of descriptorName through the same conversion and grouping path
    ''' as channel writes.
    ''' </summary>
    Public Function WriteCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal CalibrationVariablename As String, ByVal value As String) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = WriteCalibrationValueSimple(DeviceName, descriptorName, CalibrationVariablename, value)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' In this array form every calibration name must initialize; otherwise the method returns
    ''' False and nothing is written.
    ''' </summary>
    Public Function WriteCalibrationVariableValue(ByVal DeviceName As String, ByVal descriptorName As String, ByVal CalibrationVariablename() As String, ByVal value() As String) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False
        Dim z As Boolean
        z = WriteCalibrationValuesSimple(DeviceName, descriptorName, CalibrationVariablename, value)
        UnlockServer()
        Return z
    End Function

    'Legge i diritti dell'utente
    Public Function CheckRights(ByRef rightsArray As Byte()) As Boolean
        ' Fills rightsArray with the 32 authorization bytes read from the node. When communication
        ' has not been initialized, the array is left as passed and the result is False.
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False 'lock
        Dim z As Boolean
        z = ReadAuthorizations(rightsArray)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Sends one raw CAN frame described by the arguments, with no device lookup. LineString moves
    ''' ahead of Extended_CAN_Id_Flag in the call below, so keep that order when changing
    ''' signatures.
    ''' </summary>
    Public Function WriteCANMessage(ByVal BitRate As Integer, ByVal DataBitRate As Integer, ByVal MyMask As Integer, ByVal Extended_CAN_Id_Flag As Boolean, ByVal LineString As String, ByVal id As UInteger, ByVal length As Integer, ByVal bytearray() As Byte) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False 'lock
        Dim z As Boolean
        z = WriteCanPacket(BitRate, DataBitRate, MyMask, LineString, Extended_CAN_Id_Flag, id, length, bytearray)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Sends a frame and waits up to rx_timeout for the answer. The rx_ outputs are written only
    ''' when the exchange succeeds; otherwise they keep the caller's values.
    ''' </summary>
    Public Function WriteReadCANMessage(ByVal BitRate As Integer, ByVal DataBitRate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal Extended_CAN_Id_Flag As Boolean, ByVal LineString As String, ByVal id As UInteger, ByVal length As Integer, ByVal bytearray() As Byte, ByVal rx_timeout As UInteger, ByRef rx_id0 As Short, ByRef rx_id1 As Short, ByRef rx_id2 As Short, ByRef rx_id3 As Short, ByRef rx_length As Byte, ByRef rx_bytearray() As Short) As Boolean
        If isInitialized = False Then Return False

        ' Locking is forced on for this exchange whatever LockForMe says, and the caller's setting
        ' is restored afterwards. The send and the receive therefore happen under one node lock.
        Dim savedLockForMeValue As Boolean = lockForMeFlag
        lockForMeFlag = True
        Dim z As Boolean

        If LockServer() = 1 Then  'lock
            z = WriteReadCanPacket(BitRate, DataBitRate, AnswerBaseCANId, MyMask, LineString, Extended_CAN_Id_Flag, id, length, bytearray, rx_timeout, rx_id0, rx_id1, rx_id2, rx_id3, rx_length, rx_bytearray)
            UnlockServer()
        Else
            z = False
        End If

        lockForMeFlag = savedLockForMeValue

        Return z
    End Function

    ''' <summary>
    ''' Reads one frame; the id, length and byte outputs are overwritten from whatever packet the
    ''' node returns.
    ''' </summary>
    Public Function ReadCANMessage(ByVal BitRate As Integer, ByVal DataBitRate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal LineString As String, ByVal Extended_CAN_ID_flag As Boolean, ByRef id0 As Short, ByRef id1 As Short, ByRef id2 As Short, ByRef id3 As Short, ByRef length As Byte, ByRef bytearray() As Short) As Boolean
        If isInitialized = False Then Return False
        If LockServer() <> 1 Then Return False 'lock
        Dim z As Boolean
        z = ReadCanPacket(BitRate, DataBitRate, AnswerBaseCANId, MyMask, LineString, Extended_CAN_ID_flag, id0, id1, id2, id3, length, bytearray)
        UnlockServer()
        Return z
    End Function

    ''' <summary>
    ''' Serializes the whole device list DataSet. XmlWriteModeVar defaults to IgnoreSchema, so only
    ''' data is written unless the caller asks for the schema.
    ''' </summary>
    Public Function GetDeviceListXML(ByRef devicelistxml As String, Optional ByVal XmlWriteModeVar As XmlWriteMode = XmlWriteMode.IgnoreSchema) As Boolean
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetDeviceListXmlInternal(devicelistxml, XmlWriteModeVar)
    End Function

    ''' <summary>
    ''' Returns the device's distinct gain and offset scalings as XML; see GetScalingListXmlInternal
    ''' for the selection rules.
    ''' </summary>
    Public Function GetGainAndOffsetScalingListXML(ByVal deviceName As String, ByRef scalingList As String) As Boolean
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetScalingListXmlInternal(deviceName, scalingList)
    End Function

    ''' <summary>
    ''' Returns the device's channel table as XML with client column names; see
    ''' GetChannelListXmlInternal.
    ''' </summary>
    Public Function GetChannelListXML(ByVal deviceName As String, ByRef channelList As String, Optional ByVal XmlWriteModeVar As XmlWriteMode = XmlWriteMode.IgnoreSchema) As Boolean
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetChannelListXmlInternal(deviceName, channelList, XmlWriteModeVar)
    End Function

    'Legge descrittore principale e ritorna la value list xml del descrittore + il nome del descrittore
    Public Function GetFirstMainCalibrationValueListXML(ByVal deviceName As String, ByRef calibrationValueList As String, ByRef descriptorName As String) As Boolean
        ' descriptorName is returned alongside the list so the caller can pass it to the
        ' calibration read and write overloads.
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetMainCalibrationValueListXmlInternal(deviceName, calibrationValueList, descriptorName)
    End Function

    'Ritorna il nome dell'ultimo profilo usato in ECT
    Public Function GetCurrentProfileName(ByRef ectprofilename As String) As Boolean
        ' Returns True once initialized, because GetProfileName reports no failure.
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetProfileName(ectprofilename)
    End Function

    'Ritorna l'ultimo devicename selezionato
    Public Function GetLastSelectedDeviceName(ByRef DeviceName As String, ByRef fulldevicename As String) As Boolean
        ' Returns the base and full device names recorded by devicesXml, both including any
        ' multi-device ID.
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetLastDevice(DeviceName, fulldevicename)
    End Function

    'ritorna la lingua impostata in ECT all'apertura
    Public Function GetCurrentLanguageIndex(ByRef ectlanguagecode As Integer) As Boolean
        ' Returns True only for language index 0 or 1. Any other stored value comes back as 0 with
        ' False.
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetLanguageIndex(ectlanguagecode)
    End Function

    ''' <summary>
    ''' Returns the device's LSBMSB flag; False also covers a device that cannot be resolved.
    ''' </summary>
    Public Function GetLSBMSB(ByVal DeviceName As String) As Boolean
        If isInitialized = False Then Return False
        'non ci sono letture / scritture non serve il lock
        Return GetDeviceLsbMsb(DeviceName)
    End Function

    ''' <summary>
    ''' Resolving the device may load its DataSet; the ElfOriented flag is then read from the
    ''' current node. The result is False when not initialized or when the name does not resolve.
    ''' </summary>
    Public Function DeviceIsElfOriented(ByVal DeviceName As String) As Boolean
        If isInitialized = False Then Return False
        Dim _elforiented As Boolean = False
        Dim _deviceID As String = ""
        If ResolveDeviceId(DeviceName, _deviceID) Then
            _elforiented = currentNode.ECTCommObj.DevIDVAR.Item(_deviceID).ElfOriented
        End If
        Return _elforiented
    End Function

#Region "private methods"

    ''' <summary>
    ''' Writes devicesXml.deviceListDataSet to a string in the chosen mode; deviceListXml is empty
    ''' whenever False is returned.
    ''' </summary>
    Private Function GetDeviceListXmlInternal(ByRef deviceListXml As String, Optional ByVal writeMode As XmlWriteMode = XmlWriteMode.IgnoreSchema) As Boolean
        deviceListXml = ""
        Try
            Dim deviceList As DataSet = devicesXml.deviceListDataSet
            Dim writer As New System.IO.StringWriter
            deviceList.WriteXml(writer, writeMode)
            deviceListXml = writer.ToString
        Catch ex As Exception
            lastError = ex.Message
            Return False
        End Try
        Return True
    End Function

    'Ritorna la tabella scalature gain e offset associate al device selezionato.
    'Ritorna False in caso di errore di database o mancanza del device.
    Private Function GetScalingListXmlInternal(ByVal deviceName As String, ByRef scalingList As String) As Boolean
        ' Builds a new DataSet named after the device id. Its one table, Scalings, holds the rows
        ' of CalibrationScalings whose Type is 1, reduced to ID and the gain and offset columns,
        ' passed through SelectDistinct and sorted by ID. Returns False with scalingList empty
        ' when the device cannot be resolved, the table is missing, or serialization fails.
        scalingList = ""

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) = False Then Return False

        If deviceDataSet.Tables.Contains("CalibrationScalings") Then
            ' creo dataset temporaneo
            Dim resultDataSet As New DataSet
            resultDataSet.DataSetName = DeviceId ' rinomino dataset con nome del device

            ' copio struttura della tabella
            Dim scalingsTable As DataTable = deviceDataSet.Tables("CalibrationScalings").Clone

            LandaVik.DataSetUtilitiesModule.CopyTables(deviceDataSet.Tables("CalibrationScalings"), scalingsTable, "Type = 1") 'ottengo tabella temporanea con le scalature di tipo 1

            ' 3. ricavo struttura tabella temporanea con campi trasferiti al client
            Dim FieldsInTheTable() As String
            ' The third gain and offset pair is included only when the source table has a G3
            ' column, so the output has five or seven columns.
            If deviceDataSet.Tables("CalibrationScalings").Columns.Contains("G3") Then
                FieldsInTheTable = New String() {"ID", "G1", "O1", "G2", "O2", "G3", "O3"}
            Else
                FieldsInTheTable = New String() {"ID", "G1", "O1", "G2", "O2"}
            End If

            ' 4. Uso funzione di processazione tabella temporanea con campi trasferiti al client
            Dim distinctTable As DataTable
            distinctTable = LandaVik.DataSetUtilitiesModule.SelectDistinct(scalingsTable, FieldsInTheTable)

            ' 5. Ordino la tabella risultante
            distinctTable.TableName = "Scalings"
            LandaVik.DataSetUtilitiesModule.SortDataTable(distinctTable, "ID", " ASC")

            ' 6. Aggiungo la tabella risultante al DataSet temporaneo
            resultDataSet.Tables.Add(distinctTable)

            ' 7. Trasferisco al client sotto forma di stringa XML
            Try
                Dim writer As New System.IO.StringWriter
                resultDataSet.WriteXml(writer)

                scalingList = writer.ToString
            Catch ex As Exception
                lastError = ex.Message
                Return False
            End Try
            Return True
        End If

        Return False
    End Function

    'Ritorna la tabella canali associati al device selezionato.
    'Ritorna False in caso di errore di database o mancanza del device.
    Private Function GetChannelListXmlInternal(ByVal deviceName As String, ByRef channelList As String, Optional ByVal writeMode As XmlWriteMode = XmlWriteMode.IgnoreSchema) As Boolean
        ' Returns the channel table in a DataSet named after the device id. ELF-oriented devices
        ' keep only validated rows and omit TabAdr. When the loaded device set openFilter, only
        ' open rows are kept as well. Four columns are renamed for the client. Returns False with
        ' channelList empty for an unknown device, a missing Channels table or a serialization
        ' error.
        channelList = ""
        ' Identifico chiave e indice del device selezionato
        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) = False Then Return False
        ' Read from the current node, so ConnectECServer must have chosen a node before channel
        ' lists are requested.
        Dim elfOriented As Boolean = currentNode.ECTCommObj.DevIDVAR.Item(DeviceId).ElfOriented

        If deviceDataSet.Tables.Contains("Channels") Then
            ' creo dataset temporaneo
            Dim resultDataSet As New DataSet
            resultDataSet.DataSetName = DeviceId ' rinomino dataset con nome del device

            ' copio struttura della tabella
            Dim channelsTable As DataTable = deviceDataSet.Tables("Channels").Clone

            ' applico filtri opzionali sui canali (validated/open)
            Dim filter As String = ""
            ' An ELF device with openFilter gets "(Validated=true) And (Open=true)", and an ELF
            ' device alone gets "(Validated=true)". Neither gives an empty filter, which is passed
            ' to CopyTables unchanged.
            If elfOriented Then
                filter = "(Validated=true)"
            End If
            If openFilter Then
                If filter <> "" Then
                    filter += " And "
                End If
                filter += "(Open=true)"
            End If
            LandaVik.DataSetUtilitiesModule.CopyTables(deviceDataSet.Tables("Channels"), channelsTable, filter)

            ' 3. ricavo struttura tabella temporanea con campi trasferiti al client
            Dim FieldsInTheTable() As String

            If elfOriented Then
                '- Eliminato il campo TabAdr che ha perso completamente di significato
                '- Il campo Channel_ScalingID viene rinominato con ScalingID
                FieldsInTheTable = New String() {"FactoryName", "Type", "MinGraph", "MaxGraph", "Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Channel_ScalingID", "NByte", "Unit"}
            Else
                FieldsInTheTable = New String() {"TabAdr", "FactoryName", "Type", "MinGraph", "MaxGraph", "Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Channel_ScalingID", "NByte", "Unit"}
            End If

            ' 4. Uso funzione di processazione tabella temporanea con campi trasferiti al client
            Dim distinctTable As DataTable
            distinctTable = LandaVik.DataSetUtilitiesModule.SelectDistinct(channelsTable, FieldsInTheTable)
            distinctTable.TableName = "Channels"

            'Rinominare nomi campi diversi
            For Each Columns As DataColumn In distinctTable.Columns

                ' Renaming happens after SelectDistinct, so selection still uses the source field
                ' names. The sort below uses FactoryName or TabAdr, neither of which is renamed.
                Select Case Columns.ColumnName
                    Case "Channel_ScalingID"
                        Columns.ColumnName = "ScalingID"
                    Case "MinGraph"
                        Columns.ColumnName = "Minimum"
                    Case "MaxGraph"
                        Columns.ColumnName = "Maximum"
                    Case "NByte"
                        Columns.ColumnName = "Size"
                End Select

            Next

            ' 5. Ordino la tabella risultante
            If elfOriented Then
                LandaVik.DataSetUtilitiesModule.SortDataTable(distinctTable, "FactoryName", " ASC")
            Else
                LandaVik.DataSetUtilitiesModule.SortDataTable(distinctTable, "TabAdr", " ASC")
            End If

            ' 6. Aggiungo la tabella risultante al DataSet temporaneo
            resultDataSet.Tables.Add(distinctTable)

            ' 7. Trasferisco al client sotto forma di stringa XML
            Try
                Dim writer As New System.IO.StringWriter
                resultDataSet.WriteXml(writer, writeMode)

                channelList = writer.ToString
            Catch ex As Exception
                lastError = ex.Message
                Return False
            End Try
            Return True
        End If

        Return False
    End Function

    'Legge descrittore principale e ritorna la value list xml del descrittore + il nome del descrittore
    Private Function GetMainCalibrationValueListXmlInternal(ByVal deviceName As String, ByRef calibrationValueList As String, ByRef descriptorName As String) As Boolean
        ' Only ELF-oriented devices have a main descriptor here; for other devices the method
        ' returns False with both outputs empty. The descriptor is the first CalibrationTypes row
        ' with Category 1 and Validated true. descriptorName is set as soon as that row is found,
        ' even when a later step returns False.
        calibrationValueList = ""
        descriptorName = ""

        ' Identifico chiave e indice del device selezionato
        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) = False Then Return False

        Dim elfOriented As Boolean = currentNode.ECTCommObj.DevIDVAR.Item(DeviceId).ElfOriented
        If elfOriented Then

            Dim descriptorRows As DataRow()

            If deviceDataSet.Tables.Contains("CalibrationTypes") Then
                descriptorRows = deviceDataSet.Tables("CalibrationTypes").Select("Category = 1 AND Validated = true")

                If descriptorRows.Length > 0 Then
                    ' La prima riga è sempre il descrittore principale
                    descriptorName = CStr(descriptorRows(0)("ID"))

                    If deviceDataSet.Tables.Contains("CalibrationValues") Then
                        ' creo dataset temporaneo
                        Dim resultDataSet As New DataSet
                        resultDataSet.DataSetName = DeviceId ' rinomino dataset con nome del device

                        ' copio struttura della tabella
                        Dim valuesTable As DataTable = deviceDataSet.Tables("CalibrationValues").Clone

                        ' applico filtri opzionali (validated/open)
                        Dim filter As String = ""

                        ' elfOriented is always True inside this branch, so the filter always
                        ' starts with the validated clause and every later clause is appended.
                        ' With openFilter and a descriptor named MAIN, the result is
                        ' "(Validated=true) AND (Open=true) AND (Type=1) AND
                        ' (CalibrationTypeID='MAIN')".
                        If elfOriented Then
                            filter = "(Validated=true)"
                        End If
                        If openFilter Then
                            If filter <> "" Then filter += " AND "
                            filter += "(Open=true)"
                        End If
                        If filter <> "" Then
                            filter += " AND "
                            filter += "(Type=1)"
                        End If
                        If filter <> "" Then
                            filter += " AND "
                            filter = filter & "(CalibrationTypeID='" & descriptorName & "')"
                        End If

                        LandaVik.DataSetUtilitiesModule.CopyTables(deviceDataSet.Tables("CalibrationValues"), valuesTable, filter)

                        ' 3. ricavo struttura tabella temporanea con campi trasferiti al client
                        '- Il campo Var_ScalingID viene rinominato con ScalingID
                        Dim FieldsInTheTable() As String = New String() {"FactoryName", "OffsetByte", "Type", "Var_MinEdit", "Var_MaxEdit", "Var_Format", "VarNameL0", "VarNameL1", "DescL0", "DescL1", "Var_ScalingID", "NByte"}

                        ' 4. Uso funzione di processazione tabella temporanea con campi trasferiti al client
                        Dim distinctTable As DataTable
                        distinctTable = LandaVik.DataSetUtilitiesModule.SelectDistinct(valuesTable, FieldsInTheTable)
                        distinctTable.TableName = "CalibrationValues"

                        'Rinominare nomi campi diversi
                        For Each Columns As DataColumn In distinctTable.Columns

                            ' The Var_ columns and NByte are renamed to the same names the channel
                            ' list uses (ScalingID, Minimum, Maximum, Format, Size), so both lists
                            ' share column names. OffsetByte and the remaining fields keep their
                            ' own names.
                            Select Case Columns.ColumnName
                                Case "Var_ScalingID"
                                    Columns.ColumnName = "ScalingID"
                                Case "Var_MinEdit"
                                    Columns.ColumnName = "Minimum"
                                Case "Var_MaxEdit"
                                    Columns.ColumnName = "Maximum"
                                Case "NByte"
                                    Columns.ColumnName = "Size"
                                Case "Var_Format"
                                    Columns.ColumnName = "Format"
                            End Select
                        Next

                        ' 5. Ordino la tabella risultante
                        LandaVik.DataSetUtilitiesModule.SortDataTable(distinctTable, "FactoryName", " ASC")

                        ' 6. Aggiungo la tabella risultante al DataSet temporaneo
                        resultDataSet.Tables.Add(distinctTable)

                        ' 7. Trasferisco al client sotto forma di stringa XML
                        Try
                            Dim writer As New System.IO.StringWriter
                            ' Written with the default XmlWriteMode; unlike the channel list, this
                            ' method takes no mode argument.
                            resultDataSet.WriteXml(writer)

                            calibrationValueList = writer.ToString
                        Catch ex As Exception
                            lastError = ex.Message
                            Return False
                        End Try
                        Return True

                    End If

                End If

            End If

        End If

        Return False
    End Function

    Private Function GetMessageManagerName() As String

        ' Message manager name passed to the device list load during initialization.
        Return "TELLARODN_SERVER_MSG_MANAGER"

    End Function

    ' restituisce lsbmsb del device
    Private Function GetDeviceLsbMsb(ByVal deviceName As String) As Boolean

        ' Upper-cases the name and returns False at once for the literal name below, without
        ' resolving it. Otherwise it returns the resolved device's LSBMSB flag from the current
        ' node.
        deviceName = deviceName.ToUpper

        If deviceName = "_TESTDEVICE@ELVENO_" Then
            Return False
        End If

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            Return currentNode.ECTCommObj.DevIDVAR.Item(DeviceId).LSBMSB
        End If

        Return False

    End Function

    'Carica il dataset del device se il file è cambiato. Ritorna True se il dataset è disponibile.
    Private Function LoadDeviceDataSet(ByVal devicePath As String, ByVal deviceId As String, ByVal deviceFileName As String) As Boolean

        ' Reloads only when the requested file name differs, ignoring case, or the file's last
        ' write time differs from the cached one. A reload disposes the old DataSet first, then
        ' reads the device through MyRead_DEVICE_MACRO with the multi-device suffix removed from
        ' the path. On success it stores openFilter and the new cache key and reads
        ' lowSpeedDownload. On failure it returns False, with the key unchanged and deviceDataSet
        ' holding the new, unfilled DataSet.
        If (loadedDeviceFileName.ToLower <> deviceFileName.ToLower) Or (loadedDeviceFileTime <> IO.File.GetLastWriteTime(devicePath)) Then

            If Not deviceDataSet Is Nothing Then
                deviceDataSet.Dispose()
                deviceDataSet = Nothing
            End If

            deviceDataSet = New DataSet()

            Dim x As Boolean = False
            Dim y As Boolean = False
            Dim z As String = ""

            Dim openFlag As Boolean = False
            Dim otherFlag As Boolean = False
            If devicesXml.MyRead_DEVICE_MACRO(deviceManagement, agent, alterDevice, deviceDataSet, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(devicePath), Nothing, x, y, z, False, openFlag, otherFlag, False, True) = True Then
                openFilter = openFlag
                loadedDeviceId = deviceId
                loadedDeviceFileName = deviceFileName
                loadedDeviceFileTime = IO.File.GetLastWriteTime(devicePath)

                ' Compatibility check: if ectdb does not provide it, add field to "TabCan" in the dataset
                Dim table As DataTable = deviceDataSet.Tables("TabCan")
                ' Device files without LowSpeedDownload in TabCan get the column added and row 0
                ' set to False, so the read below always finds a value; TabCan must have at least
                ' one row.
                If Not table.Columns.Contains("LowSpeedDownload") Then
                    GallaNor.EvneZa.Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(deviceDataSet, "TabCan", "LowSpeedDownload", 1, Nothing)
                    table.Rows(0)("LowSpeedDownload") = False
                End If

                lowSpeedDownload = CBool(table.Rows(0)("LowSpeedDownload"))

                Return True
            Else
                Return False
            End If

        Else
            Return True
        End If

    End Function

    ' Legge l'identificativo del device. Restituisce True se ha trovato il nome del device, False altrimenti.
    Private Function ResolveDeviceId(ByVal deviceName As String, ByRef deviceId As String) As Boolean

        ' Turns any accepted form of a device name into a device id and makes sure deviceDataSet
        ' holds that device. A multi-device id from the device key is inserted into the path, so
        ' each instance gets its own file name. The id is the file name with the extension removed
        ' twice, upper-cased: a path ending in ABC.V2.XML gives deviceFileName ABC.V2 and deviceId
        ' ABC. The cache is reused when the write time matches and the cached file name or id
        ' equals deviceFileName.
        Dim deviceIndex As Integer = devicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(deviceName)
        If deviceIndex = -1 Then
            ' non trovato
            deviceId = ""
            Return False
        End If

        Dim deviceKey As String = devicesXml.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(deviceName)
        Dim multiDeviceId As String = devicesXml.ExtractMultiDeviceID(deviceKey)
        Dim devicePath As String = devicesXml.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(deviceIndex).Trim
        Dim fullDevicePath As String

        If multiDeviceId <> "" Then
            fullDevicePath = devicesXml.InsertMultiDeviceId(devicePath, multiDeviceId).Trim
        Else
            fullDevicePath = devicePath
        End If

        Dim deviceFileName As String = IO.Path.GetFileNameWithoutExtension(fullDevicePath).ToUpper.Trim
        deviceId = IO.Path.GetFileNameWithoutExtension(deviceFileName).ToUpper.Trim

        If deviceId = "" Then
            ' nome del device non letto
            deviceId = ""
            Return False
        End If

        ' The write time comes from devicePath, the path without the multi-device id, which is
        ' also the path LoadDeviceDataSet records.
        If (Not deviceDataSet Is Nothing) AndAlso loadedDeviceFileTime = IO.File.GetLastWriteTime(devicePath) Then
            If loadedDeviceFileName.ToUpper = deviceFileName Then
                deviceId = loadedDeviceId
                Return True
            ElseIf loadedDeviceId.ToUpper = deviceFileName Then
                deviceId = loadedDeviceId
                Return True
            End If

        End If

        If (Not deviceDataSet Is Nothing) AndAlso loadedDeviceFileTime = IO.File.GetLastWriteTime(devicePath) AndAlso loadedDeviceFileName.ToUpper = deviceFileName Then
            deviceId = loadedDeviceId
            Return True
        ElseIf LoadDeviceDataSet(devicePath, deviceId, deviceFileName) Then
            Dim propertiesResult As String = ""
            Dim propertiesFlag As Boolean = False

            ' Needs a connected node to read device properties. Without one the call fails, and
            ' the load time is cleared so the next request reloads.
            If currentNode Is Nothing Then loadedDeviceFileTime = Date.MinValue : Return False

            Call TalvaLor.DeviceProperties.Get_Properties_ByDeviceName(agent, devicesXml, currentNode.ECTCommObj, availableLines, True, propertiesFlag, True, forceStaticTableReadFlag, deviceDataSet, openFilter, fullDevicePath, propertiesResult)

            Return True
        Else
            ' A failed load clears the cache key and openFilter, so the next request tries to load
            ' again.
            deviceDataSet.Dispose()
            deviceDataSet = Nothing
            openFilter = False
            loadedDeviceId = ""
            loadedDeviceFileName = ""
            loadedDeviceFileTime = Date.MinValue

            Return False
        End If

    End Function

    'Inizializza un solo canale on the fly
    Private Function InitSingleChannel(ByVal deviceName As String, ByVal deviceId As String, ByVal channelName As String) As Boolean
        ' ReDim without Preserve drops all cached slots, so slot 0 always gets a fresh definition
        ' here. The reuse test in InitChannel saves work only for array requests.
        ReDim onTheFlyChannels(0)
        Return InitChannel(0, deviceName, deviceId, channelName)
    End Function

    ''' <summary>
    ''' Prepares slot index for channelName on device deviceId, creating the OnTheFlyChannel on
    ''' first use. The definition is rebuilt only when the slot holds a different channel id or
    ''' device. Otherwise the existing definition is kept and counted as success. A rebuilt
    ''' definition whose byte size is zero or negative counts as failure.
    ''' </summary>
    Private Function InitChannel(ByVal index As Integer, ByVal deviceName As String, ByVal deviceId As String, ByVal channelName As String) As Boolean
        Dim failed As Boolean = False
        If currentNode Is Nothing Then Return False 'Non connessi al server dedicato di ECT

        If onTheFlyChannels(index) Is Nothing Then
            onTheFlyChannels(index) = New TalvaLor.OnTheFlyChannel(currentNode.ECTCommObj)
        End If

        ' A leading "*" followed by text that IsNumeric accepts is dropped, so "*42" is looked up
        ' as "42". "*X" and a lone "*" pass through unchanged.
        If (channelName.StartsWith("*") And channelName.Length > 1) AndAlso IsNumeric(channelName.Substring(1)) Then
            channelName = channelName.Substring(1)
        End If

        'Se la variabile richiesta non è la stessa dell'istanza corrente elaborata allora rileggi la definizione della variabile
        If (onTheFlyChannels(index).TemporaryReferenceChannelID <> channelName) Or (onTheFlyChannels(index).GetDeviceName <> deviceId) Then

            Dim elfOriented As Boolean = currentNode.ECTCommObj.DevIDVAR(deviceId).ElfOriented
            Dim deviceKey As String = devicesXml.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(deviceName)
            Dim languageIndex As Integer = 0

            ' The return value is ignored; languageIndex falls back to 0 for an unreadable or
            ' unsupported registry value.
            Call GetLanguageIndex(languageIndex)

            If onTheFlyChannels(index).InitAsChannel(channelName, deviceDataSet, deviceKey, elfOriented, languageIndex, communicationInitialized, "") = True Then
                If onTheFlyChannels(index).GetNBytes <= 0 Then
                    failed = True
                End If
            Else
                failed = True
            End If
        End If

        Return Not failed
    End Function

    ''' <summary>
    ''' Resizes the slot array to one slot per name, keeping existing slots so unchanged names skip
    ''' redefinition, then initializes each slot. Returns True when at least one channel
    ''' initializes. ReadMultipleChannels and WriteChannels then skip slots whose IsValid is False.
    ''' An empty name array leaves no slots and returns False.
    ''' </summary>
    Private Function InitChannels(ByVal deviceName As String, ByVal deviceId As String, ByVal channelNames() As String) As Boolean

        Dim result As Boolean = False

        ReDim Preserve onTheFlyChannels(channelNames.Length - 1)
        For index As Integer = 0 To channelNames.Length - 1
            If InitChannel(index, deviceName, deviceId, channelNames(index)) = True Then result = True
        Next

        Return result

    End Function

    Private Function InitSingleCalibrationValue(ByVal deviceName As String, ByVal deviceId As String, ByVal descriptorName As String, ByVal calibrationName As String) As Boolean
        ' ReDim without Preserve drops all cached slots, so a single calibration request always
        ' builds a fresh definition in slot 0.
        ReDim onTheFlyChannels(0)
        Return InitCalibrationValue(0, deviceName, deviceId, descriptorName, calibrationName)
    End Function

    ''' <summary>
    ''' Unlike InitChannels, this returns True only when every calibration name initializes; a
    ''' single failure makes the callers return False before any read or write.
    ''' </summary>
    Private Function InitCalibrationValues(ByVal deviceName As String, ByVal deviceId As String, ByVal descriptorName As String, ByVal calibrationNames() As String) As Boolean

        Dim failed As Boolean = False

        ReDim Preserve onTheFlyChannels(calibrationNames.Length - 1)
        For index As Integer = 0 To calibrationNames.Length - 1
            If InitCalibrationValue(index, deviceName, deviceId, descriptorName, calibrationNames(index)) = False Then failed = True
        Next

        Return Not failed

    End Function

    ''' <summary>
    ''' Uses the same slot logic as InitChannel but builds an ELF-oriented calibration definition
    ''' from descriptorName and calibrationName. The reuse test compares only the calibration name
    ''' and the device, not the descriptor.
    ''' </summary>
    Private Function InitCalibrationValue(ByVal index As Integer, ByVal deviceName As String, ByVal deviceId As String, ByVal descriptorName As String, ByVal calibrationName As String) As Boolean
        Dim failed As Boolean = False
        If currentNode Is Nothing Then Return False 'Non connessi al server dedicato di ECT

        If onTheFlyChannels(index) Is Nothing Then
            onTheFlyChannels(index) = New TalvaLor.OnTheFlyChannel(currentNode.ECTCommObj)
        End If

        'Se la variabile richiesta non è la stessa dell'istanza corrente elaborata allora rileggi la definizione della variabile
        If (onTheFlyChannels(index).TemporaryReferenceChannelID <> calibrationName) Or (onTheFlyChannels(index).GetDeviceName <> deviceId) Then

            Dim elfOriented As Boolean = currentNode.ECTCommObj.DevIDVAR(deviceId).ElfOriented
            Dim deviceKey As String = devicesXml.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(deviceName)
            Dim languageIndex As Integer = 0

            Call GetLanguageIndex(languageIndex)

            If onTheFlyChannels(index).InitAsELFOrientedCalibrationValue(descriptorName, calibrationName, deviceDataSet, deviceKey, elfOriented, languageIndex, communicationInitialized) Then
                If onTheFlyChannels(index).GetNBytes <= 0 Then
                    failed = True
                End If
            Else
                failed = True
            End If
        End If

        Return Not failed
    End Function

    'Connessione al server
    Private Function ConnectToNode(ByVal node As VallaLin.IxraDex, ByVal ClientNameModifier As String) As Boolean
        ' Starts the node's communication server, then initializes communication with
        ' ClientNameModifier once per ECT object. A False from LanciaServer ends the attempt, but
        ' an exception from it is only logged and initialization is still tried. While
        ' communicationInitialized is True, any node returns True without a new initialization;
        ' DisconnectFromNode must run first.
        Try
            If node.ECTCommObj.LanciaServer() = False Then Return False

        Catch ex As Exception
            lastError = ex.Message
            GallaNor.MessageModule.SendDebugMessage(0, "An error occurred while trying to launch ECUCommServer: " & ex.Message)
        End Try

        If communicationInitialized = False Then

            Try
                communicationInitialized = node.ECTCommObj.SCO_InitComunicazione(ClientNameModifier)
            Catch ex As Exception
                lastError = ex.Message
                GallaNor.MessageModule.SendDebugMessage(0, "An error occurred while trying to initi communication: " & ex.Message)
            End Try
            If communicationInitialized = False Then

                GallaNor.MessageModule.SendDebugMessage(0, "Communication not initialized")

                Return False
            Else
                Dim svrIp As String = ""
                If Not node.ECTCommObj Is Nothing Then
                    svrIp = node.ECTCommObj.Server_IP
                End If

                GallaNor.MessageModule.SendDebugMessage(0, "communication has been started between ECTSERVER and communication server at " + svrIp)

                Return True
            End If
        Else
            Return True
        End If

    End Function

    ' Disconnessione dal server
    Private Function DisconnectFromNode() As Boolean
        ' Returns False without a remote call when communication was never initialized. Otherwise
        ' it asks currentNode to close and clears communicationInitialized whatever the close
        ' returns, so the next ConnectECServer initializes again.
        Dim result As Boolean
        If communicationInitialized = False Then
            Return False
        Else
            If Not currentNode Is Nothing Then
                Try
                    result = currentNode.CloseCommunicationWithTheNode()
                Catch ex As Exception
                    lastError = ex.Message
                    result = False
                End Try
            Else
                result = False
            End If

            LogMessage("communication has been closed")

            communicationInitialized = False
        End If

        Return result

    End Function

    ' verifica connessione effettiva al server dedicato
    Private Function IsClientConnected(ByVal forceRead As Boolean) As Boolean
        ' Queries the node's connection state directly; unlike DisconnectFromNode, it ignores
        ' communicationInitialized.
        If currentNode Is Nothing Then Return False
        Return currentNode.ECTCommObj.SCO_IlClientEstConnessoAlServer(forceRead)
    End Function

    'Legge indirizzo ram tabella statica del device richiesto
    Private Function ReadStaticTableAddressInternal(ByVal deviceName As String, ByRef address As Long) As Boolean

        ' Resolves the device, then asks for its static table start. That address is requested
        ' only while communication is initialized.
        deviceName = deviceName.ToUpper

        Dim deviceId As String = ""
        If ResolveDeviceId(deviceName, deviceId) Then

            If ReadStaticTableStart(deviceId, address) Then
                Return True
            Else
                Return False
            End If

        Else
            Return False

        End If

    End Function

    Private Function ReadChannelAttributesInternal(ByVal deviceName As String, ByVal channelName As String, ByRef address As String, ByRef size As Integer, ByRef signedType As Boolean, ByRef floatType As Boolean) As Boolean

        ' Address, size and the signed and float flags come from the slot-0 definition; no device
        ' read takes place.
        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitSingleChannel(deviceName, DeviceId, channelName) Then
                address = CStr(onTheFlyChannels(0).GetFullAddress.ReadOnlyAddressValue())
                size = onTheFlyChannels(0).GetNBytes()
                signedType = onTheFlyChannels(0).GetValueIsSigned()
                floatType = onTheFlyChannels(0).GetValueIsFloat()

                Return True

            Else
                Return False

            End If

        Else
            Return False

        End If

    End Function

    'Legge valore canale
    Private Function ReadChannelValueInternal(ByVal deviceName As String, ByVal channelName As String, ByRef result As String) As Boolean
        deviceName = deviceName.ToUpper
        ' result starts as "#", so every False path, including an unknown device, leaves that
        ' marker.
        result = "#"

        Dim numericValue As Double = 0
        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then

            If InitSingleChannel(deviceName, DeviceId, channelName) Then
                If ReadSingleChannel(result, numericValue) = True Then
                    Return True

                Else
                    Return False
                End If

            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    'Legge valore canale: valore numerico
    Private Function ReadChannelDoubleValueInternal(ByVal deviceName As String, ByVal channelName As String, ByRef result As Double) As Boolean

        deviceName = deviceName.ToUpper

        ' textValue collects the text form and is discarded; result stays 0 on any failure.
        Dim textValue As String = "#"
        result = 0
        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitSingleChannel(deviceName, DeviceId, channelName) Then

                If ReadSingleChannel(textValue, result) = True Then
                    Return True

                Else
                    Return False
                End If

            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Resolves the device once for all names, so every channel is read from the same device. An
    ''' unknown device leaves results untouched. If no channel initializes, every result becomes
    ''' "#". If some do, ReadMultipleChannels sets the failed slots to "#" itself.
    ''' </summary>
    Private Function ReadChannelValuesInternal(ByVal deviceName As String, ByVal channelNames() As String, ByRef results() As String) As Boolean

        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        Dim numericValues() As Double = New Double() {}

        If ResolveDeviceId(deviceName, DeviceId) Then

            If InitChannels(deviceName, DeviceId, channelNames) = True Then

                If ReadMultipleChannels(results, numericValues) = True Then
                    Return True
                Else
                    Return False
                End If
            Else

                For index As Integer = 0 To results.Length - 1

                    results(index) = "#"

                Next

                Return False

            End If

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Mirrors the text version: results become 0 when no channel initializes and stay untouched
    ''' for an unknown device.
    ''' </summary>
    Private Function ReadChannelDoubleValuesInternal(ByVal deviceName As String, ByVal channelNames() As String, ByRef results() As Double) As Boolean

        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        Dim textValues() As String = New String() {}

        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitChannels(deviceName, DeviceId, channelNames) = True Then

                If ReadMultipleChannels(textValues, results) = True Then
                    Return True
                Else
                    Return False
                End If
            Else

                For index As Integer = 0 To results.Length - 1

                    results(index) = 0

                Next

                Return False

            End If

        Else
            Return False
        End If

    End Function

    Private Function ReadCalibrationValueInternal(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationName As String, ByRef textResult As String, ByRef numericResult As Double) As Boolean

        deviceName = deviceName.ToUpper

        ' Both outputs are reset before any lookup, so a False return always leaves "#" and 0.
        numericResult = 0
        textResult = "#"

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitSingleCalibrationValue(deviceName, DeviceId, descriptorName, calibrationName) = True Then

                If ReadSingleChannel(textResult, numericResult) = True Then

                    Return True

                Else
                    Return False

                End If
            Else

                Return False

            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Outputs are not reset here; ReadMultipleChannels resets each slot when it runs. When
    ''' resolution or initialization fails, they keep what the caller passed.
    ''' </summary>
    Private Function ReadCalibrationValuesInternal(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationNames() As String, ByRef textResults() As String, ByRef numericResults() As Double) As Boolean

        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""

        If ResolveDeviceId(deviceName, DeviceId) Then

            If InitCalibrationValues(deviceName, DeviceId, descriptorName, calibrationNames) = True Then

                If ReadMultipleChannels(textResults, numericResults) = True Then
                    Return True
                Else
                    Return False
                End If
            Else

                Return False

            End If
        Else
            Return False
        End If

    End Function

    'Scrive area di memoria in device CAN
    Private Function WriteMemoryAreaInternal(ByVal deviceName As String, ByVal address As ULong, ByVal areaSize As Integer, ByVal buffer() As Byte, ByVal maxSize As Integer, ByVal pause As Integer) As Boolean

        ' Resolves the device name to an id and hands the bytes to WriteCanMemory; no channel
        ' definition is involved.
        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If WriteCanMemory(DeviceId, address, areaSize, buffer, maxSize, pause) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

    'Legge area di memoria in device CAN
    Private Function ReadMemoryAreaByAddress(ByVal deviceName As String, ByVal address As ULong, ByVal areaSize As UInteger, ByRef result() As Byte) As Boolean

        deviceName = deviceName.ToUpper

        ' result is emptied first, so a failed lookup returns an empty array rather than the
        ' caller's old contents.
        ReDim result(-1)
        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then

            If ReadCanMemory(DeviceId, address, areaSize, result) Then
                Return True
            Else
                Return False
            End If

        Else
            Return False

        End If

    End Function

    'Legge area di memoria in device CAN a partire dall'indirizzo del canale
    Private Function ReadMemoryAreaByChannel(ByVal deviceName As String, ByVal channelName As String, ByVal areaSize As UInteger, ByRef result() As Byte) As Boolean

        deviceName = deviceName.ToUpper

        ReDim result(-1)
        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then

            If InitSingleChannel(deviceName, DeviceId, channelName) Then

                ' The channel provides only the start address; the byte count comes from areaSize,
                ' not from the channel size.
                If ReadCanMemory(DeviceId, onTheFlyChannels(0).GetFullAddress().ReadOnlyAddressValue, areaSize, result) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False

            End If

        Else
            Return False

        End If

    End Function

    'Legge dato indirizzato da canali on the fly
    Private Function ReadSingleChannel(ByRef textValue As String, ByRef numericValue As Double) As Boolean

        ' Reads slot 0 through SCO_ReadDataCAN and decodes it by channel type. Bitwise (1280)
        ' bytes use the loaded device's byte order, while hexadecimal (512) and binary (768) use a
        ' fixed order. Binary output is those hex digits passed through BIN_FROM_HEX. These types
        ' and text (1024) return 0 as the number; other types return the channel's decoded text
        ' and number. A successful read that the channel rejects still returns True with "#".
        textValue = "#"
        numericValue = 0
        Dim buffer As Byte() = New Byte() {}

        If currentNode Is Nothing Then Return False 'Non connessi al server dedicato di ECT

        Dim readResult As Boolean
        Dim statusValue As UInt64
        Dim statusCode As Int32

        readResult = currentNode.ECTCommObj.SCO_ReadDataCAN(communicationInitialized, onTheFlyChannels(0).GetDeviceName(), onTheFlyChannels(0).GetFullAddress().ReadOnlyAddressValue, onTheFlyChannels(0).GetNBytes(), statusCode, statusValue, buffer)
        If readResult Then
            'Decodifica risultato
            onTheFlyChannels(0).AssegnaValoreDaBuffer(buffer)
            If onTheFlyChannels(0).GetUEsitoUltimaLettura() = True Then

                Select Case onTheFlyChannels(0).GetChannelType()
                    Case 1280
                        'Bitwise value
                        Dim myresult As String
                        ' Uses loadedDeviceId, the device of the cached DataSet, which
                        ' ResolveDeviceId has just set for this request.
                        myresult = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(onTheFlyChannels(0).GetNBytes(), currentNode.ECTCommObj.DevIDVAR(loadedDeviceId).LSBMSB, buffer)

                        textValue = "0x" + myresult
                        numericValue = 0

                    Case 512
                        'Hexadecimal value
                        Dim myresult As String
                        myresult = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(onTheFlyChannels(0).GetNBytes(), False, buffer)

                        textValue = "0x" + myresult
                        numericValue = 0

                    Case 768
                        'Binary value
                        Dim myresult As String
                        myresult = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(onTheFlyChannels(0).GetNBytes(), False, buffer)

                        textValue = LandaVik.StringModule.BIN_FROM_HEX(myresult)
                        numericValue = 0

                    Case 1024
                        'Text value
                        textValue = onTheFlyChannels(0).GetUltimoValoreStringaLetto
                        numericValue = 0

                    Case Else
                        textValue = onTheFlyChannels(0).GetUltimoValoreStringaLetto
                        numericValue = onTheFlyChannels(0).GetUltimoValoreNumericoLetto

                End Select

            Else
                textValue = "#"
                numericValue = 0
            End If

        Else
            onTheFlyChannels(0).AzzeraValore()
            textValue = "#"
            numericValue = 0

        End If

        Return readResult

    End Function

    'Legge i valori di tutti i canali on the fly
    Private Function ReadMultipleChannels(ByRef textValues() As String, ByRef numericValues() As Double) As Boolean

        ' Reads every valid slot of onTheFlyChannels in one pass. AddReadRequest queues one
        ' request per byte, grouped by device. ExecuteReadRequests performs a window read per
        ' device into readBuffer, and GetReadData copies each channel's bytes back for decoding.
        ' Shorter output arrays are grown to the slot count, and every slot starts as "#" and 0.
        ' Always returns True; per-channel failures show up only as "#".
        Dim result As Boolean = True
        'Ridimensiona strutture
        ReDim readBuffer(0)
        ' The array starts with room for 2000 byte requests; AddReadRequest grows it when a
        ' channel would overflow it.
        ReDim readRequests(2000)
        Dim deviceInfos As Dictionary(Of String, DeviceReadInfo) = New Dictionary(Of String, DeviceReadInfo)
        readRequestCount = 0

        'Adatta le richieste alla dimensione del vettore di canali on the fly
        If textValues.Length < onTheFlyChannels.Length Then Array.Resize(textValues, onTheFlyChannels.Length)
        If numericValues.Length < onTheFlyChannels.Length Then Array.Resize(numericValues, onTheFlyChannels.Length)

        'Prepara le liste di lettura
        For index As Integer = 0 To onTheFlyChannels.Length - 1
            textValues(index) = "#"
            numericValues(index) = 0
            If onTheFlyChannels(index).IsValid Then
                AddReadRequest(deviceInfos, onTheFlyChannels(index).GetDeviceName(), readRequests, readRequestCount, onTheFlyChannels(index).GetFullAddress().ReadOnlyAddressValue, onTheFlyChannels(index).GetNBytes)
            End If
        Next

        'Esegue le richieste di lettura
        ExecuteReadRequests(readRequestCount, deviceInfos, readBuffer)

        'Assegna i valori letti
        For index As Integer = 0 To onTheFlyChannels.Length - 1
            If onTheFlyChannels(index).IsValid Then
                If GetReadData(deviceInfos, readBuffer, onTheFlyChannels(index).GetDeviceName(), onTheFlyChannels(index).GetFullAddress().ReadOnlyAddressValue, onTheFlyChannels(index).GetNBytes(), channelBuffer) = True Then
                    onTheFlyChannels(index).AssegnaValoreDaBuffer(channelBuffer)
                    If onTheFlyChannels(index).GetUEsitoUltimaLettura() = True Then
                        If onTheFlyChannels(index).GetValueIsString = True Then
                            'Canale di tipo text
                            textValues(index) = onTheFlyChannels(index).GetUltimoValoreStringaLetto()
                            numericValues(index) = 0
                        Else
                            'Canale numerico
                            Dim numericValue As Double = onTheFlyChannels(index).GetUltimoValoreNumericoLetto()
                            ' Numbers are formatted with up to six decimals and without grouping,
                            ' and any comma becomes a dot, so the decimal separator does not
                            ' depend on the locale. 2.5 gives "2.5" and 1234.56789012 gives
                            ' "1234.56789".
                            textValues(index) = Replace(Format(numericValue, "##############0.######"), ",", ".")
                            numericValues(index) = numericValue
                        End If
                    Else
                        'L'ultima lettura non è andata a buon fine
                        textValues(index) = "#"
                        numericValues(index) = 0
                    End If
                Else
                    'Non sono riuscito ad effettuare la lettura
                    onTheFlyChannels(index).AzzeraValore()
                    textValues(index) = "#"
                    numericValues(index) = 0
                End If
            Else
                'Canale non valido
                onTheFlyChannels(index).AzzeraValore()
                textValues(index) = "#"
                numericValues(index) = 0
            End If
        Next

        Return result

    End Function

    'Legge: indirizzo tabella statica
    Private Function ReadStaticTableStart(ByVal deviceId As String, ByRef address As Long) As Boolean

        ' Returns False with address untouched unless communication is initialized, a node is
        ' chosen, and the returned address reports IsOK.
        Dim result As Boolean = False 'valore default

        If communicationInitialized Then

            If currentNode Is Nothing Then Return False 'Non connessi al server dedicato di ECT

            'Richiede tabella statica
            Dim staticTableAddress As GallaNor.AddressS
            staticTableAddress = currentNode.ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(communicationInitialized, deviceId, False, True)
            If staticTableAddress.IsOK Then
                address = CLng(staticTableAddress.ReadOnlyAddressValue())
                result = True
            End If

        End If

        Return result

    End Function

    'Scrive area di memoria in device CAN
    Private Function WriteCanMemory(ByVal deviceId As String, ByVal address As ULong, ByVal areaSize As Integer, ByVal buffer() As Byte, ByVal maxSize As Integer, ByVal pause As Integer) As Boolean

        ' Passes the whole buffer to WriteCAN_XBasedBuffer with start offset 0, length areaSize,
        ' and the chunk size and pause. Returns True whenever a node is present.
        If currentNode Is Nothing Then
            Return False
        End If

        currentNode.ECTCommObj.WriteCAN_XBasedBuffer(deviceId, address, buffer, 0, areaSize, maxSize, pause)

        Return True

    End Function

    'Legge area di memoria in device CAN
    Private Function ReadCanMemory(ByVal deviceId As String, ByVal address As ULong, ByVal areaSize As UInteger, ByRef result() As Byte) As Boolean

        ' The node fills a 1-based buffer whose slot 0 is not data, so result receives buffer(1)
        ' onward; a buffer of length 5 yields 4 bytes. lowSpeedDownload from the loaded device
        ' selects the download mode, and only a return code of 1 counts as success.
        ReDim result(-1)
        Dim buffer(-1) As Byte

        If currentNode Is Nothing Then
            'Non connessi al server dedicato di ECT
            Return False
        End If

        If currentNode.ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(lowSpeedDownload, deviceId, address, areaSize, buffer) = 1 Then
            Array.Resize(result, buffer.Length - 1)
            Array.ConstrainedCopy(buffer, 1, result, 0, buffer.Length - 1)
            Return True
        Else
            Return False
        End If

    End Function

    'Ritorna il nome dell'ultimo profilo usato in ECT (default DEFAULT)
    Private Function GetProfileName(ByRef profileName As String) As Boolean

        ' Reads the UserName value with DEFAULT as fallback. If the read throws, DEFAULT is
        ' returned and written back to the registry, and the outer Try swallows any error from
        ' that write. The result is always True.
        Try
            Try
                profileName = LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "UserName", "DEFAULT")
            Catch ex As Exception
                lastError = ex.Message
                profileName = "DEFAULT"
                LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", profileName)
            End Try
        Catch ex As Exception
            lastError = ex.Message
        End Try

        Return True

    End Function

    'Ritorna l'ultimo devicename selezionato in ECT
    Private Function GetLastDevice(ByRef deviceName As String, ByRef fullDeviceName As String) As Boolean
        ' Both names come from devicesXml's registry readers. An exception returns False with
        ' lastError set, and deviceName may already be set when only the second read throws.
        Try
            deviceName = devicesXml.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID
            fullDeviceName = devicesXml.LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId
            Return True
        Catch ex As Exception
            lastError = ex.Message
            Return False
        End Try

    End Function

    'ritorna la lingua impostata in ECT all'apertura
    Private Function GetLanguageIndex(ByRef languageIndex As Integer) As Boolean

        ' Reads Default Language, defaulting to 0, and converts it with CShort, so a non-numeric
        ' value throws and falls back to 0. Values 0 and 1 return True; any other value is
        ' replaced by 0 and returns False. languageIndex is therefore always 0 or 1 on return.
        Try
            Try
                'legge la lingua impostata su ECT (english = default)
                languageIndex = CShort(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Default Language", 0))
            Catch ex As Exception
                lastError = ex.Message
                languageIndex = 0 'in caso di errore in lettura del registro usa la lingua english
            End Try

            Select Case languageIndex
                Case 0, 1 'inglese, italiano
                    Return True
                Case Else
                    languageIndex = 0
                    Return False
            End Select

        Catch ex As Exception
            lastError = ex.Message
            languageIndex = 0
            Return False
        End Try

    End Function

    Private Sub LogMessage(ByVal message As String)

    End Sub

    'richiede il lock se LockForMe è attivo
    Private Function LockServer() As Int16

        ' Returns 1 without a remote call when LockForMe is off. When it is on, returns the node's
        ' SCO_Client_LockForMe code, or 0 when no node is chosen. Callers treat anything other
        ' than 1 as a refusal.
        If lockForMeFlag = True Then
            Dim returnvalue As Int16
            If currentNode Is Nothing Then
                returnvalue = 0
            Else
                returnvalue = currentNode.ECTCommObj.SCO_Client_LockForMe()
            End If
            Return returnvalue
        End If

        Return 1

    End Function

    'rilascia il lock se LockForMe è attivo
    Private Function UnlockServer() As Int16

        ' Mirrors LockServer; the public methods ignore its result.
        If lockForMeFlag = True Then
            Dim returnvalue As Int16
            If currentNode Is Nothing Then
                returnvalue = 0
            Else
                returnvalue = currentNode.ECTCommObj.SCO_Client_UnLockForMe()
            End If
            Return returnvalue
        End If

        Return 1

    End Function

#End Region

#Region "buffer"

    'Ritorna i byte letti per il canale richiesto
    Private Function GetReadData(ByRef deviceInfos As Dictionary(Of String, DeviceReadInfo), ByRef buffer() As AddressByte, ByVal deviceName As String, ByVal address As ULong, ByVal size As Integer, ByRef result() As Byte) As Boolean

        ' Every valid slot's device was added to deviceInfos by AddReadRequest in the same pass,
        ' so the lookup finds it. The result is True only when that device's slice was marked
        ' readable and CopyReadData ran.
        If address < 0 Then
            Return False
        ElseIf deviceInfos(deviceName).IsReadable Then
            CopyReadData(deviceInfos, buffer, deviceName, address, size, result)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Searches the device's slice for the first entry whose Address equals the channel start and
    ''' copies size consecutive bytes into result(1..size). result(0) is size when it fits in a byte
    ''' and 0 otherwise. A size-2 channel matched at index 7 gives {2, buffer(7).Value,
    ''' buffer(8).Value}. Bytes past the end of buffer stay 0. When no entry matches, result stays
    ''' all zero.
    ''' </summary>
    Private Sub CopyReadData(ByRef deviceInfos As Dictionary(Of String, DeviceReadInfo), ByRef buffer() As AddressByte, ByVal deviceName As String, ByVal address As ULong, ByVal size As Integer, ByRef result() As Byte)

        ReDim result(size)
        Dim index As Long
        Dim byteIndex As Long
        Dim lastBufferIndex As Long = UBound(buffer)
        Dim firstIndex As Long = deviceInfos(deviceName).FirstIndex
        Dim lastIndex As Long = deviceInfos(deviceName).LastIndex

        For index = firstIndex To lastIndex
            If buffer(index).Address = address Then
                If size < 256 Then
                    result(0) = size
                Else
                    result(0) = 0
                End If

                For byteIndex = 1 To size
                    If index + byteIndex - 1 <= lastBufferIndex Then
                        result(byteIndex) = buffer(index + byteIndex - 1).Value
                    End If
                Next

                Exit Sub
            End If
        Next

    End Sub

    'Memorizza la struttura di richiesta di lettura
    Private Sub AddReadRequest(ByRef deviceInfos As Dictionary(Of String, DeviceReadInfo), ByVal deviceName As String, ByRef requests() As ReadRequest, ByRef requestCount As Integer, ByVal address As ULong, ByVal size As Integer)

        ' Queues one request per channel byte, appending at requestCount + 1 and advancing
        ' requestCount. A device gets a DeviceReadInfo on first use; its RequestCount grows by
        ' size and its AnswerBaseCanId is refreshed from the current node. Requests of different
        ' devices may interleave here; ExecuteReadRequests regroups them by device.
        If deviceInfos.ContainsKey(deviceName) = False Then deviceInfos.Add(deviceName, New DeviceReadInfo)

        ' With UBound 2000, requestCount 1999 and size 4, 2003 exceeds the bound, so the array
        ' grows to UBound 2000 * 2 + 4 = 4004, leaving room for the new bytes.
        If requestCount + size > UBound(requests) Then ReDim Preserve requests(UBound(requests) * 2 + size)

        Dim index As Long
        Dim firstIndex As Long = deviceInfos(deviceName).RequestCount + 1
        Dim lastIndex As Long = firstIndex + size - 1
        Dim info As DeviceReadInfo

        For index = firstIndex To lastIndex
            requestCount = requestCount + 1
            ' Convert.ToUInt32 throws OverflowException for results above UInt32.MaxValue, so
            ' channel byte addresses must fit in 32 bits.
            requests(requestCount).Address = Convert.ToUInt32(address + (index - firstIndex))
            requests(requestCount).EndAddress = Convert.ToUInt32(address + (lastIndex - firstIndex))
            requests(requestCount).DeviceName = deviceName
        Next

        info = deviceInfos(deviceName)
        info.AnswerBaseCanId = currentNode.ECTCommObj.DevIDVAR(deviceName).AnswerBaseCANId_Application
        info.RequestCount = deviceInfos(deviceName).RequestCount + size
        deviceInfos(deviceName) = info

    End Sub

    'Trasforma le richieste di lettura in strutture per l'accesso CAN ed esegue la lettura
    Private Sub ExecuteReadRequests(ByVal requestCount As Integer, ByRef deviceInfos As Dictionary(Of String, DeviceReadInfo), ByRef buffer() As AddressByte)

        ' Builds a 1-based varLocations list with one entry per queued byte, grouped device by
        ' device in deviceInfos key order, and a matching 1-based devices list with each device's
        ' CAN identifiers. After ReadDeviceWindows fills the values, it copies them into buffer in
        ' the same order. For each device it then records FirstIndex, LastIndex and IsReadable.
        ' Devices with no queued bytes get no window and are marked readable.
        Dim varLocations() As VallaLin.ECTCommunicationModule.ID11BIT_NAMED_DeviceVarLocation
        Dim devices() As VallaLin.ECTCommunicationModule.ID11BIT_NAMED_DeviceShortInfoExtended

        Dim varCount As Integer = 0
        Dim index As Integer
        Dim varIndex As Integer
        Dim deviceIndex As Int16
        Dim lastDeviceName As String = ""

        varIndex = 1
        deviceIndex = 1
        ReDim varLocations(0)
        ReDim devices(0)

        Dim deviceNames As List(Of String) = New List(Of String)
        Dim deviceCount As Integer

        ' Keys are copied to a list first so that deviceInfos entries can be reassigned inside the
        ' loop.
        For Each key As String In deviceInfos.Keys
            deviceNames.Add(key)
        Next

        For Each deviceName As String In deviceNames
            If deviceInfos(deviceName).RequestCount > 0 Then

                ReDim Preserve varLocations(UBound(varLocations) + deviceInfos(deviceName).RequestCount)
                ReDim Preserve devices(deviceIndex)

                ' All requests are scanned once per device, so each device's bytes land
                ' contiguously in varLocations in the order they were queued.
                For index = 1 To requestCount
                    If readRequests(index).DeviceName = deviceName Then
                        varLocations(varIndex).Devicename = deviceName
                        varLocations(varIndex).DLV.idDevice = CByte(currentNode.ECTCommObj.DevIDVAR(deviceName).AskBaseCANId_Application_IDEFI)
                        varLocations(varIndex).DLV.MemAddr = readRequests(index).Address
                        varLocations(varIndex).DLV.MemAddrEnd = readRequests(index).EndAddress
                        varLocations(varIndex).DLV.Value = 0
                        varCount = varCount + 1
                        varIndex = varIndex + 1
                    End If
                Next

                devices(deviceIndex).Devicename = deviceName
                devices(deviceIndex).DSIE.idDevice = CByte(currentNode.ECTCommObj.DevIDVAR(deviceName).AskBaseCANId_Application_IDEFI)

                ' On the high-speed line the answer base id is multiplied by 8, so 0x70 becomes
                ' 0x380; on other lines it is used as is.
                If currentNode.ECTCommObj.DevIDVAR(deviceName).LineString_Application = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.HighSpeed) Then
                    devices(deviceIndex).DSIE.baseCANId = deviceInfos(deviceName).AnswerBaseCanId * 8
                Else
                    devices(deviceIndex).DSIE.baseCANId = deviceInfos(deviceName).AnswerBaseCanId
                End If
                devices(deviceIndex).DSIE.maskCANId = deviceInfos(deviceName).MaskCanId
                devices(deviceIndex).DSIE.protVers = deviceInfos(deviceName).ProtocolVersion
                devices(deviceIndex).DSIE.AllMyChannelsAreWorking = 0
                deviceIndex = deviceIndex + CShort(1)
            Else
                'c'è una richiesta ad un device, ma nessuna variabile è richiesta per quel device
                Dim emptyInfo As DeviceReadInfo = deviceInfos(deviceName)
                emptyInfo.IsReadable = True
                deviceInfos(deviceName) = emptyInfo
            End If
        Next

        ReDim Preserve varLocations(varCount)

        deviceCount = UBound(devices)

        ' When no bytes were queued there is nothing to read, and buffer is left as it was.
        If Not (varCount = 0 Or deviceCount = 0) Then

            ReadDeviceWindows(varLocations, varCount, devices, deviceCount)

            If varCount > 0 Then

                ReDim buffer(varCount)

                lastDeviceName = ""
                deviceIndex = 0
                For varIndex = 1 To varCount
                    Dim deviceName As String = varLocations(varIndex).Devicename
                    Dim lastInfo As DeviceReadInfo

                    ' varLocations is grouped by device in the same order as devices, so the n-th
                    ' new device name seen here matches devices(n). Its AllMyChannelsAreWorking
                    ' value decides IsReadable.
                    If lastDeviceName <> deviceName Then
                        lastDeviceName = deviceName
                        deviceIndex = deviceIndex + CShort(1)
                        Dim firstInfo As DeviceReadInfo = deviceInfos(deviceName)
                        firstInfo.FirstIndex = varIndex
                        'Se per il device corrente le variabili sono significative
                        If deviceIndex <= UBound(devices) Then firstInfo.IsReadable = devices(deviceIndex).DSIE.AllMyChannelsAreWorking <> 0
                        deviceInfos(deviceName) = firstInfo
                    End If

                    buffer(varIndex).Address = varLocations(varIndex).DLV.MemAddr
                    buffer(varIndex).Value = varLocations(varIndex).DLV.Value

                    lastInfo = deviceInfos(deviceName)
                    lastInfo.LastIndex = varIndex
                    deviceInfos(deviceName) = lastInfo
                Next

            End If

        End If

    End Sub

    'Legge le finestre di memoria di ciascun device
    Private Sub ReadDeviceWindows(ByRef varLocations() As VallaLin.ECTCommunicationModule.ID11BIT_NAMED_DeviceVarLocation, ByRef varCount As Integer, ByRef devices() As VallaLin.ECTCommunicationModule.ID11BIT_NAMED_DeviceShortInfoExtended, ByVal deviceCount As Integer)

        ' For each device, copies its entries out of varLocations into a 1-based deviceVars array
        ' and selects the device's line and bit rate. It reads all entries in one
        ' LetturaDatiConsistentiFinestreAttiveWithMaskCan call, then writes values and status back
        ' in the same order. If the line or bit rate cannot be set, the device is marked not
        ' working and its values keep the 0 set in ExecuteReadRequests.
        For deviceIndex As Integer = 1 To deviceCount

            Dim deviceInfo(1) As VallaLin.ECTCommunicationModule.ID11BIT_SHARED_DeviceShortInfoExtended
            deviceInfo(1) = devices(deviceIndex).DSIE

            'Recupero le variabili del device
            Dim deviceVars(UBound(varLocations)) As VallaLin.ECTCommunicationModule.ID11BIT_SHARED_DeviceVarLocation
            Dim deviceVarCount As Integer = 0
            Dim lineOk As Boolean
            Dim bitRateOk As Boolean

            For varIndex As Integer = 1 To varCount
                If varLocations(varIndex).Devicename = devices(deviceIndex).Devicename Then
                    deviceVarCount = deviceVarCount + 1
                    deviceVars(deviceVarCount) = varLocations(varIndex).DLV
                End If
            Next

            lineOk = True : bitRateOk = True
            currentNode.ECTCommObj.SetLineAndBitRatePerLetturaFinestra(devices(deviceIndex).Devicename, lineOk, bitRateOk)
            If lineOk And bitRateOk Then

                currentNode.ECTCommObj.LetturaDatiConsistentiFinestreAttiveWithMaskCan(deviceVars, deviceVarCount, deviceInfo, 1)

            Else
                'Impossibile leggere le variabili del device
                deviceInfo(1).AllMyChannelsAreWorking = 0
            End If

            devices(deviceIndex).DSIE = deviceInfo(1)

            'Distribuisco i valori letti
            deviceVarCount = 0
            For varIndex As Integer = 1 To varCount
                If varLocations(varIndex).Devicename = devices(deviceIndex).Devicename Then
                    deviceVarCount = deviceVarCount + 1
                    varLocations(varIndex).DLV = deviceVars(deviceVarCount)
                End If
            Next

        Next

    End Sub

    'Scrive i valori richiesti nei canali on the fly
    Private Function WriteChannels(ByVal values() As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidSize As Boolean) As Boolean
        ' Converts the value of each valid slot, matched by slot index, into bytes keyed by
        ' absolute address in a sorted map. It then merges adjacent bytes into groups of at most
        ' maxBytes and sends each group to the loaded device. Returns True when at least one slot
        ' produced bytes with a valid address, even if the send lock is then refused. Rejected
        ' slots are left out, with reasons in the ByRef flags.
        Dim maxBytes As Integer = 4
        Dim pause As Integer = 0

        If currentNode Is Nothing Then Return False 'Non connessi al server dedicato di ECT

        Dim written As Boolean = False
        Dim bytesByAddress As SortedDictionary(Of Long, Byte) = New SortedDictionary(Of Long, Byte)
        Dim numericValue As Double

        'Prepara le richieste di scrittura
        For channelIndex As Integer = 0 To onTheFlyChannels.Length - 1
            If onTheFlyChannels(channelIndex).IsValid Then
                Dim hexValue As String = ""
                If ConvertValueToHex(onTheFlyChannels(channelIndex), values(channelIndex), numericValue, hexValue, outOfRange, invalidFormat, invalidSize) Then
                    ' ONEBASED_BUFFER_FROM_HEX returns a 1-based buffer, hence byteIndex runs from
                    ' 1 to NBytes.
                    Dim valueBuffer() As Byte = currentNode.ECTCommObj.ONEBASED_BUFFER_FROM_HEX(loadedDeviceId, hexValue, onTheFlyChannels(channelIndex).GetNBytes())
                    Dim channelAddress As GallaNor.AddressS = onTheFlyChannels(channelIndex).GetFullAddress()
                    If channelAddress.IsOK() Then
                        written = True
                        For byteIndex As Integer = 1 To onTheFlyChannels(channelIndex).GetNBytes()
                            Dim byteAddress As Long = Convert.ToInt64(channelAddress.ReadOnlyAddressValue() + CLng(byteIndex - 1))
                            ' Add throws ArgumentException when two slots cover the same byte
                            ' address, so one call cannot write overlapping channels.
                            bytesByAddress.Add(byteAddress, valueBuffer(byteIndex))
                        Next
                    End If
                End If
            End If
        Next

        If bytesByAddress.Count > 0 Then

            'Raggruppa i byte contigui in transazioni CAN
            Dim groups As Dictionary(Of Long, List(Of Byte)) = New Dictionary(Of Long, List(Of Byte))
            Dim buffer As List(Of Byte) = New List(Of Byte)
            Dim startAddress As Long = -1
            Dim lastAddress As Long = -1
            ' Walks addresses in ascending order. A group closes when it reaches maxBytes, when
            ' its start address is odd (so an odd start yields one byte), or at a gap. With
            ' maxBytes 4, bytes at 0x100 to 0x105 give groups 0x100 (4 bytes) and 0x104 (2 bytes).
            ' Bytes at 0x101 to 0x103 give 0x101 (1 byte) and 0x102 (2 bytes).
            For Each item As KeyValuePair(Of Long, Byte) In bytesByAddress
                Dim myKey As Long = item.Key
                Dim myVal As Byte = item.Value
                If startAddress = -1 Then
                    startAddress = myKey
                End If
                If buffer.Count = 0 Or myKey = (lastAddress + 1) Then
                    buffer.Add(myVal)
                    If buffer.Count = maxBytes Or startAddress Mod 2 = 1 Then
                        groups.Add(startAddress, buffer)
                        buffer = New List(Of Byte)

                        startAddress = -1
                    End If
                Else
                    groups.Add(startAddress, buffer)
                    buffer = New List(Of Byte)

                    startAddress = myKey
                    buffer.Add(myVal)
                End If

                lastAddress = myKey
            Next
            If buffer.Count > 0 Then
                groups.Add(startAddress, buffer)
                buffer = New List(Of Byte)

                startAddress = -1
            End If

            bytesByAddress.Clear()

            'Invio delle transazioni
            If LockServer() = 1 Then

                ' Reached only when LockServer returns 1. With LockForMe on, that is a second lock
                ' request made inside the public call's own lock, and the groups are discarded
                ' unsent when it is refused.
                For Each group As KeyValuePair(Of Long, List(Of Byte)) In groups
                    Dim data As Byte() = group.Value.ToArray
                    currentNode.ECTCommObj.WriteCAN_XBasedBuffer(loadedDeviceId, CULng(group.Key), data, 0, data.Length, maxBytes, pause)
                Next

                UnlockServer()

            End If

            groups.Clear()
        End If

        Return written

    End Function

    'Converte un valore float nella stringa esadecimale del canale
    Private Function FloatToHex(ByVal channel As TalvaLor.OnTheFlyChannel, ByVal value As Double, ByRef sizeError As Boolean) As String

        ' Turns a value into the hex digits of a 4-byte Single or 8-byte Double after undoing the
        ' channel's scaling with IngToIng_Scaled_to_Orig; any other size sets sizeError and
        ' returns "0". BitConverter gives bytes in machine order. They are reversed when the
        ' loaded device's LSBMSB is False, then formatted with that same flag.
        sizeError = False
        Dim valueBytes() As Byte
        Dim resultString As String

        Select Case channel.GetNBytes
            Case 4
                Dim singleValue As Single = CSng(value)

                singleValue = channel.GetDtbScalingOrFormula.scaling.IngToIng_Scaled_to_Orig_X_Single(singleValue, False)
                valueBytes = BitConverter.GetBytes(singleValue)
            Case 8
                Dim doubleValue As Double = value

                doubleValue = channel.GetDtbScalingOrFormula.scaling.IngToIng_Scaled_to_Orig_X_Double(doubleValue, False)
                valueBytes = BitConverter.GetBytes(doubleValue)
            Case Else
                sizeError = True
                Return "0"
        End Select

        If currentNode.ECTCommObj.DevIDVAR.Item(loadedDeviceId).LSBMSB = False Then
            Array.Reverse(valueBytes)
        End If

        ' oneBasedBytes has NBytes + 1 slots with slot 0 unused, the layout the formatter expects.
        Dim oneBasedBytes(channel.GetNBytes) As Byte
        Array.Copy(valueBytes, 0, oneBasedBytes, 1, channel.GetNBytes)

        resultString = ""

        If loadedDeviceId <> "" Then
            resultString = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(channel.GetNBytes, currentNode.ECTCommObj.DevIDVAR(loadedDeviceId).LSBMSB, oneBasedBytes)
        End If

        Return resultString
    End Function

    'Converte il valore richiesto nella stringa esadecimale da scrivere
    Private Function ConvertValueToHex(ByVal channel As TalvaLor.OnTheFlyChannel, ByVal value As String, ByRef numericValue As Double, ByRef hexValue As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidSize As Boolean) As Boolean

        ' Produces hexValue as "0x" plus digits suited to the channel type, and sets a flag saying
        ' why a value is rejected. Signed channels go through the scaling's Ingtobin_X. Bitwise,
        ' hexadecimal and binary values are parsed and rendered with VB Hex. Text is turned into
        ' character codes. Other values are scaled as float or integer. Afterwards the digit count
        ' is checked against the channel size, and some integer values against MinEdit and
        ' MaxEdit.
        If channel.GetValueIsSigned Then

            Dim text As String

            text = value
            LandaVik.StringModule.SostituisciStringa(text, ",", ".")
            ' Commas are replaced by dots before parsing, so a comma decimal separator is read
            ' like a dot.
            numericValue = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(text, False)

            Dim binaryValue As ULong
            binaryValue = channel.GetDtbScalingOrFormula.scaling.Ingtobin_X(numericValue, channel.GetNBytes, True, False)

            ' hexValue is set only when converting the binary value back keeps the sign of
            ' numericValue; otherwise it keeps the value it came in with.
            If Math.Sign(channel.GetDtbScalingOrFormula.scaling.BintoingDouble_X(binaryValue, channel.GetNBytes, True)) = Math.Sign(numericValue) Then
                ' la ritrasformazione dei segni e' gestita dalla BintoingDouble
                hexValue = "0x" + LandaVik.StringModule.HEX_From_Dec(binaryValue)
            End If

        Else

            If channel.GetChannelType = 1280 Then
                'Bitwise value
                Dim hexText As String = ""

                Try
                    ' Hex renders whatever number the parser returns, so a parsed 255 becomes
                    ' "0xFF". A parse or conversion exception sets invalidFormat.
                    hexText = "0x" + Hex(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(value, False))
                Catch ex As Exception
                    lastError = ex.Message
                    invalidFormat = True
                    Return False
                End Try

                If Len(hexText) < 3 Then
                    invalidFormat = True
                    Return False
                End If

                If (Len(hexText) > 1) Then

                    If Left(UCase(hexText), 2) <> "0X" Then
                        invalidFormat = True
                        Return False
                    End If

                End If

                ' Bitwise digits keep their order; unlike the hexadecimal, binary and text
                ' branches, no LSBMSB reversal is applied here.
                If LandaVik.StringModule.Caratteri_proibiti(UCase(Right(hexText, Len(hexText) - 2)), "0123456789ABCDEF") Then
                    invalidFormat = True
                    Return False
                End If

                Dim hexDigits As String = Right(hexText, Len(hexText) - 2)

                hexValue = "0x" + hexDigits

            ElseIf channel.GetChannelType = 512 Then
                'Hexadecimal value
                Dim hexText As String = ""

                Try
                    hexText = "0x" + Hex(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(value, False))
                Catch ex As Exception
                    lastError = ex.Message
                    invalidFormat = True
                    Return False
                End Try

                If Len(hexText) < 3 Then
                    invalidFormat = True
                    Return False
                End If

                If (Len(hexText) > 1) Then

                    If Left(UCase(hexText), 2) <> "0X" Then
                        invalidFormat = True
                        Return False
                    End If

                End If

                Dim hexDigits As String = Right(hexText, Len(hexText) - 2)

                If LandaVik.StringModule.Caratteri_proibiti(UCase(hexDigits), "0123456789ABCDEF") Then
                    invalidFormat = True
                    Return False
                End If

                ' For LSBMSB devices the byte pairs are reversed before writing, and numericValue
                ' is then parsed from the reversed text.
                If loadedDeviceId <> "" Then
                    If currentNode.ECTCommObj.DevIDVAR.Item(loadedDeviceId).LSBMSB = True Then
                        hexDigits = ReverseHexBytes(hexDigits)
                    End If

                End If

                hexValue = "0x" + hexDigits

                numericValue = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(hexValue, False)

            ElseIf channel.GetChannelType = 768 Then
                'Binary value
                Dim hexText As String

                Try
                    ' Binary input is parsed to a number and re-expressed in hex; the "0x" prefix
                    ' is added only after the optional byte reversal.
                    hexText = Hex(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(value, False))
                Catch ex As Exception
                    lastError = ex.Message
                    invalidFormat = True
                    Return False
                End Try

                If hexText = "" Then
                    invalidFormat = True
                    Return False
                End If

                If loadedDeviceId <> "" Then
                    If currentNode.ECTCommObj.DevIDVAR.Item(loadedDeviceId).LSBMSB = True Then
                        hexText = ReverseHexBytes(hexText)
                    End If

                End If

                hexValue = "0x" + hexText

                numericValue = LandaVik.StringModule.ValEsa(hexValue)

            ElseIf channel.GetChannelType = 1024 Then
                'Text value
                Dim mytext As String
                mytext = value
                Dim myinputstringinhex As String = ""

                ' Each character adds the Hex of its ASCASCII code, and the digits are padded with
                ' 0 on the right to NBytes * 2. For a 4-byte channel, 4 digits become 8 with the
                ' last four 0. Longer text is not cut here; the size check below rejects it.
                For charIndex As Integer = 1 To Len(mytext)
                    myinputstringinhex = myinputstringinhex + Hex(LandaVik.StringModule.ASCASCII(Mid(mytext, charIndex, 1)))
                Next

                Dim mymaxlengthfortextvar As Integer
                mymaxlengthfortextvar = channel.GetNBytes * 2

                If Len(myinputstringinhex) < mymaxlengthfortextvar Then
                    myinputstringinhex = myinputstringinhex.PadRight(mymaxlengthfortextvar, "0"c)

                End If

                If loadedDeviceId <> "" Then
                    If currentNode.ECTCommObj.DevIDVAR.Item(loadedDeviceId).LSBMSB = True Then
                        myinputstringinhex = ReverseHexBytes(myinputstringinhex)
                    End If

                End If

                hexValue = "0x" + myinputstringinhex
            Else
                ' Floats go through FloatToHex, where only sizes 4 and 8 are accepted; any other
                ' size sets invalidSize.
                If channel.GetValueIsFloat Then
                    Dim text As String
                    Dim sizeError As Boolean
                    text = Trim(value)
                    LandaVik.StringModule.SostituisciStringa(text, ",", ".")
                    numericValue = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(text, False)
                    hexValue = "0x" + FloatToHex(channel, numericValue, sizeError)
                    If sizeError Then
                        invalidSize = True
                        Return False
                    End If
                Else

                    Dim text As String
                    text = Trim(value)
                    LandaVik.StringModule.SostituisciStringa(text, ",", ".")
                    numericValue = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(text, False)

                    Dim binaryHex As String

                    ' Integers are converted to raw units by Ingtobin_X and then to hex; an empty
                    ' hex string counts as an invalid format.
                    binaryHex = LandaVik.StringModule.HEX_From_Dec(channel.GetDtbScalingOrFormula.scaling.Ingtobin_X(numericValue, channel.GetNBytes, False, False))

                    If binaryHex = "" Then
                        invalidFormat = True
                        Return False
                    Else
                        hexValue = "0x" + binaryHex
                    End If

                End If
            End If

        End If

        ' hexValue may hold at most NBytes * 2 digits after "0x". For a 2-byte channel, "0x1234"
        ' (6 characters) passes and "0x12345" (7) fails.
        If Len(hexValue) > (channel.GetNBytes * 2 + 2) Then
            invalidFormat = True
            Return False
        End If

        ' The range check applies only to integer channels that are signed or of type 0. The raw
        ' value is turned back into engineering units with the channel's signedness and compared
        ' with MinEdit and MaxEdit, so an engineering value of 300 with MaxEdit 255 sets
        ' outOfRange.
        If channel.GetValueIsFloat = False Then
            If channel.GetValueIsSigned = True Or channel.GetChannelType = 0 Then
                Dim binaryValue As ULong = LandaVik.StringModule.ValEsa(hexValue)
                Dim engineeringValue As Double = channel.GetDtbScalingOrFormula.scaling.BintoingDouble_X(binaryValue, channel.GetNBytes(), GallaNor.EvneZa.IsSigned(channel.GetChannelType()))

                If engineeringValue < channel.MinEdit Or engineeringValue > channel.MaxEdit Then
                    outOfRange = True
                    Return False
                End If
            End If

        End If

        Return True
    End Function

    ''' <summary>
    ''' Used for hexadecimal, binary and text values of LSBMSB devices to swap the byte order of the
    ''' digits before writing.
    ''' </summary>
    Private Function ReverseHexBytes(ByVal hexText As String) As String
        Dim _Ris As String = ""
        ' Reverses the order of byte pairs: "A1B2C3" becomes "C3B2A1". With an odd length a leading
        ' "0" is added first, so "ABC" becomes "BC0A".
        If hexText.Length Mod 2 = 1 Then hexText = "0" & hexText
        For index As Integer = 0 To hexText.Length - 2 Step 2
            _Ris = hexText.Substring(index, 2) + _Ris
        Next
        Return _Ris
    End Function

#End Region

#Region "authorization flags"

    'Operazione: Ricerca diritto di utilizzo da parte dell'utente e del modulo software ECT
    Private Function ReadAuthorizations(ByRef authorizations() As Byte) As Boolean
        ' Needs initialized communication and a node that reports itself connected on a forced
        ' check; SCO_LeggiAutorizzazioni then fills the 32-byte array. The array is sized only
        ' after the first check, so without initialized communication it keeps the caller's size.
        ' With no node or no connection it comes back as 32 zero bytes.
        If communicationInitialized = False Then Return False
        ReDim authorizations(31)
        If currentNode Is Nothing Then Return False 'Non connessi al server dedicato di ECT

        If currentNode.ECTCommObj.SCO_IlClientEstConnessoAlServer(True) = False Then Return False 'Non connessi al server dedicato di ECT

        If currentNode.ECTCommObj.SCO_LeggiAutorizzazioni(authorizations, True) = False Then Return False

        Return True

    End Function

#End Region

#Region "Write and Read CAN Protocol"

    ''' <summary>
    ''' Forwards the frame to the node; a return code of 1 means the frame was accepted for sending.
    ''' </summary>
    Private Function WriteCanPacket(ByVal BitRate As Integer, ByVal DataBitRate As Integer, ByVal MyMask As Integer, ByVal LineString As String, ByVal Extended_CAN_Id_Flag As Boolean, ByVal id As UInteger, ByVal length As Integer, ByVal bytearray() As Byte)
        Return currentNode.ECTCommObj.SCO_GenericaScritturaPacchettoCan_nodevice(BitRate, DataBitRate, MyMask, LineString, Extended_CAN_Id_Flag, id, length, bytearray) = 1
    End Function

    ''' <summary>
    ''' Starts from an initialized packet structure, which the node fills with the answer; the rx_
    ''' outputs are copied from it only when the node returns 1.
    ''' </summary>
    Private Function WriteReadCanPacket(ByVal BitRate As Integer, ByVal DataBitRate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal LineString As String, ByVal Extended_CAN_Id_Flag As Boolean, ByVal id As UInteger, ByVal length As Integer, ByVal bytearray() As Byte, ByVal rx_timeout As UInteger, ByRef rx_id0 As Short, ByRef rx_id1 As Short, ByRef rx_id2 As Short, ByRef rx_id3 As Short, ByRef rx_length As Byte, ByRef rx_bytearray() As Short) As Boolean

        Dim tppc As New VallaLin.ECTCommunicationModule.TipoPacchettoCan
        tppc.Initialize()
        Dim returnvalue As Boolean = currentNode.ECTCommObj.SCO_GenericaScritturaELetturaPacchettoCan_nodevice(BitRate, DataBitRate, AnswerBaseCANId, MyMask, LineString, Extended_CAN_Id_Flag, id, length, bytearray, rx_timeout, tppc) = 1

        If returnvalue = True Then
            rx_id0 = tppc.Idr0
            rx_id1 = tppc.Idr1
            rx_id2 = tppc.Idr2
            rx_id3 = tppc.Idr3
            rx_length = tppc.Nbytes
            rx_bytearray = tppc.AByte
        End If

        Return returnvalue

    End Function

    ''' <summary>
    ''' The packet returned by the node replaces the initialized one, and every output is copied
    ''' from it.
    ''' </summary>
    Private Function ReadCanPacket(ByVal BitRate As Integer, ByVal DataBitRate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal LineString As String, ByVal Extended_CAN_Id_Flag As Boolean, ByRef id0 As Short, ByRef id1 As Short, ByRef id2 As Short, ByRef id3 As Short, ByRef length As Byte, ByRef bytearray() As Short) As Boolean

        Dim tppc As New VallaLin.ECTCommunicationModule.TipoPacchettoCan
        tppc.Initialize()

        tppc = currentNode.ECTCommObj.SCO_GenericaLetturaPacchettoCan_nodevice(BitRate, DataBitRate, AnswerBaseCANId, MyMask, LineString, Extended_CAN_Id_Flag)

        id0 = tppc.Idr0
        id1 = tppc.Idr1
        id2 = tppc.Idr2
        id3 = tppc.Idr3
        length = tppc.Nbytes
        bytearray = tppc.AByte

        Return True
    End Function

#End Region

#Region "Write routines"

    ''' <summary>
    ''' Writes one channel: it resolves the device, defines slot 0 and passes a one-element value
    ''' array to WriteChannels. WriteChannels' result is returned; it is True when bytes were
    ''' queued.
    ''' </summary>
    Private Function WriteChannelValueInternal(ByVal deviceName As String, ByVal channelName As String, ByVal value As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidSize As Boolean) As Boolean
        'Scrive definitivamente canale
        outOfRange = False : invalidFormat = False : invalidSize = False

        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitSingleChannel(deviceName, DeviceId, channelName) = True Then

                Dim values(0) As String : values(0) = value

                If WriteChannels(values, outOfRange, invalidFormat, invalidSize) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Array form, with values matched to channelNames by index. InitChannels succeeds when any
    ''' channel initializes, so slots that are not IsValid are skipped by WriteChannels while the
    ''' others are written.
    ''' </summary>
    Private Function WriteChannelValuesInternal(ByVal deviceName As String, ByVal channelNames() As String, ByVal values() As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidSize As Boolean) As Boolean
        'vale anche per scrivere array di channels

        outOfRange = False : invalidFormat = False : invalidSize = False

        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitChannels(deviceName, DeviceId, channelNames) = True Then

                If WriteChannels(values, outOfRange, invalidFormat, invalidSize) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The Simple wrappers supply throwaway flags, so the public overloads can ignore the rejection
    ''' details.
    ''' </summary>
    Private Function WriteChannelValueSimple(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname As String, ByVal value As String) As Boolean
        Dim outOfRange As Boolean = Nothing
        Dim invalidFormat As Boolean = Nothing
        Dim invalidSize As Boolean = Nothing
        Return WriteChannelValueInternal(DeviceNameWithOrWithoutElf, channelname, value, outOfRange, invalidFormat, invalidSize)
    End Function

    Private Function WriteChannelValuesSimple(ByVal DeviceNameWithOrWithoutElf As String, ByVal channelname() As String, ByVal value() As String) As Boolean
        Dim outOfRange As Boolean = Nothing
        Dim invalidFormat As Boolean = Nothing
        Dim invalidSize As Boolean = Nothing
        Return WriteChannelValuesInternal(DeviceNameWithOrWithoutElf, channelname, value, outOfRange, invalidFormat, invalidSize)
    End Function

#End Region

#Region "Write Calibration value"

    Private Function WriteCalibrationValueSimple(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationName As String, ByVal value As String) As Boolean
        Dim outOfRange As Boolean = Nothing
        Dim invalidFormat As Boolean = Nothing
        Dim invalidSize As Boolean = Nothing
        Return WriteCalibrationValueInternal(deviceName, descriptorName, calibrationName, value, outOfRange, invalidFormat, invalidSize)
    End Function

    Private Function WriteCalibrationValuesSimple(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationNames() As String, ByVal values() As String) As Boolean
        Dim outOfRange As Boolean = Nothing
        Dim invalidFormat As Boolean = Nothing
        Dim invalidSize As Boolean = Nothing
        Return WriteCalibrationValuesInternal(deviceName, descriptorName, calibrationNames, values, outOfRange, invalidFormat, invalidSize)
    End Function

    ''' <summary>
    ''' Follows the same path as WriteChannelValueInternal, but slot 0 is defined as a calibration
    ''' value of descriptorName.
    ''' </summary>
    Private Function WriteCalibrationValueInternal(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationName As String, ByVal value As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidSize As Boolean) As Boolean
        'Scrive definitivamente valore di calibrazione
        outOfRange = False : invalidFormat = False : invalidSize = False

        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitSingleCalibrationValue(deviceName, DeviceId, descriptorName, calibrationName) = True Then

                Dim values() As String : ReDim values(0)
                values(0) = value
                If WriteChannels(values, outOfRange, invalidFormat, invalidSize) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Array form; unlike channel arrays, every calibration name must initialize, otherwise nothing
    ''' is written.
    ''' </summary>
    Private Function WriteCalibrationValuesInternal(ByVal deviceName As String, ByVal descriptorName As String, ByVal calibrationNames() As String, ByVal values() As String, ByRef outOfRange As Boolean, ByRef invalidFormat As Boolean, ByRef invalidSize As Boolean) As Boolean
        'vale anche per scrivere array di valori di calibrazione
        outOfRange = False : invalidFormat = False : invalidSize = False

        deviceName = deviceName.ToUpper

        Dim DeviceId As String = ""
        If ResolveDeviceId(deviceName, DeviceId) Then
            If InitCalibrationValues(deviceName, DeviceId, descriptorName, calibrationNames) = True Then

                If WriteChannels(values, outOfRange, invalidFormat, invalidSize) Then
                    Return True
                Else
                    Return False
                End If

            Else

                Return False
            End If
        Else
            Return False
        End If

    End Function

#End Region

End Class
