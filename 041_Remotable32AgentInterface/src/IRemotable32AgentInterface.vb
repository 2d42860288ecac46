''' <summary>
''' Declares fifteen members for implementers to supply: thirteen functions and two subs, with no
''' implementation of its own. Every function returns a Boolean except ResetLineNameToAPossibleCase,
''' which returns a String. Most richer results come back through ByRef parameters, so a caller sees
''' them only when it passes a variable rather than an expression.
''' </summary>
Public Interface IRemotable32AgentInterface

    ''' <summary>
    ''' debugflag is passed by value, so the Boolean return is the only result the caller receives.
    ''' </summary>
    Function ConnectToCommunicationServer(debugflag As Boolean) As Boolean

    Function DisconnectFromCommunicationServer() As Boolean

    ''' <summary>
    ''' Besides the Boolean return, the implementation can write results into isok and Address;
    ''' Address is a Long, so it holds 64-bit values.
    ''' </summary>
    Function GetStaticTableStartAddress(DeviceKeyWithOrWithoutMultiDeviceId As String, ByRef isok As Boolean, ByRef Address As Long) As Boolean

    ''' <summary>
    ''' Every parameter is by value, so the Boolean return is the only result; application and
    ''' kernel settings arrive as parallel groups, and the Byte parameters limit KernelID,
    ''' ProtocolType and AddressMapLocation to 0 through 255.
    ''' </summary>
    Function InitializeDevice(FullDevicePath As String,
                              bitrate_Application As Integer, databitrate_Application As Integer, lineString_Application As String,
                              bitrate_Kernel As Integer, databitrate_Kernel As Integer, lineString_Kernel As String,
                              KernelID As Byte,
                              ProtocolType As Byte,
                              FrameDelay As Integer,
                              EcuInfo As String,
                              NewKernel As Boolean,
                              App_Extended_CAN_Id_Flag As Boolean,
                              Kernel_Extended_CAN_Id_Flag As Boolean,
                              AskBaseCANId_Application As Integer,
                              AskBaseCANId_Kernel As Integer,
                              AnswerBaseCANId_Application As Integer,
                              AnswerBaseCANId_Kernel As Integer,
                              AskBaseCANId_Application_IDEFI As Integer,
                              AskBaseCANId_Kernel_IDEFI As Integer,
                              Extended_CAN_Id_MS18BITS_Application As Integer,
                              Extended_CAN_Id_MS18BITS_Kernel_ToECU As Integer,
                              Extended_CAN_Id_MS18BITS_Kernel_ToPC As Integer,
                              LSBMSB As Boolean,
                              ForceTSAddressToMSBLSB As Boolean,
                              ElfOriented As Boolean,
                              AddressMapLocation As Byte,
                              SourceName As String,
                              SourceIDName As String,
                              SourceIDSize As Integer,
                              SourceIDValue As String,
                              SourceIDAddress As Long) As Boolean

    ''' <summary>
    ''' Five ByRef outputs follow the inputs; because CANRxBuffer is ByRef, the implementation can
    ''' replace the caller's array, not only fill it.
    ''' </summary>
    Function ReadChannelData(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId As String,
                             elforiented As Boolean,
                             statictableindex As Integer,
                             float As Boolean,
                             signed As Boolean,
                             representationtype As Integer,
                             format As String,
                             g1 As Double,
                             o1 As Double,
                             g2 As Double,
                             o2 As Double,
                             ByRef hexaddress As String,
                             ByRef singlevaluelenght As Integer,
                             ByRef overalllenght As Integer,
                             ByRef value As String,
                             ByRef CANRxBuffer As Byte()) As Boolean

    ''' <summary>
    ''' inBuffer is passed ByVal, but arrays are reference types, so the implementation can still
    ''' change its contents; only encryptedBuffer lets it hand back a different array.
    ''' </summary>
    Function BlowFishEncrypt(initString As String,
                             inBuffer As Byte(),
                             ByRef encryptedBuffer As Byte()) As Boolean

    ''' <summary>
    ''' Has the same shape as BlowFishEncrypt; inBubber is the input and decryptedBuffer the
    ''' replaceable output.
    ''' </summary>
    Function BlowFishDecrypt(initString As String,
                             inBubber As Byte(),
                             ByRef decryptedBuffer As Byte()) As Boolean

    ''' <summary>
    ''' All ten Result_ arrays are ByRef so the implementation can allocate them, and nothing in the
    ''' signature ties their lengths to each other or to ArraySize; VarDaIndividuare_Buffer is ByRef
    ''' while its size is by value.
    ''' </summary>
    Function Remote_est_doAnalysisAllVars(FileName As String, ByRef est_version As Integer,
                                          ByRef ArraySize As Integer,
                                          VarDaIndividuare_Name As String, ByRef VarDaIndividuare_Buffer() As Byte, VarDaIndividuare_Buffersize As Integer, ByRef VarDaIndividuare_Address As Integer,
                                          ByRef Status As Integer, ByRef Result_Name() As String, ByRef Result_Address() As Long, ByRef Result_byteSize() As Long, ByRef Result_bitOffset() As Long, ByRef Result_bitSize() As Long, ByRef Result_flagBitValue() As Byte, ByRef Result_flagELFVarType() As Byte, ByRef Result_flagStati() As Byte, ByRef Result_moduleName() As String, ByRef Result_functionName() As String) As Boolean

    ''' <summary>
    ''' The parameter list matches Remote_est_doAnalysisAllVars except for the first ByRef version
    ''' value, so callers can reuse the same variables for either call.
    ''' </summary>
    Function Remote_dwarf_doAnalysisAllVars(FileName As String, ByRef Dwarf_version As Integer,
                                            ByRef ArraySize As Integer,
                                            VarDaIndividuare_Name As String, ByRef VarDaIndividuare_Buffer() As Byte, VarDaIndividuare_Buffersize As Integer, ByRef VarDaIndividuare_Address As Integer,
                                            ByRef Status As Integer, ByRef Result_Name() As String, ByRef Result_Address() As Long, ByRef Result_byteSize() As Long, ByRef Result_bitOffset() As Long, ByRef Result_bitSize() As Long, ByRef Result_flagBitValue() As Byte, ByRef Result_flagELFVarType() As Byte, ByRef Result_flagStati() As Byte, ByRef Result_moduleName() As String, ByRef Result_functionName() As String) As Boolean

    ''' <summary>
    ''' Takes no arguments and returns nothing, so any effect falls on state held outside the call
    ''' and the caller gets no outcome signal.
    ''' </summary>
    Sub Remote_est_clearAnalysisResult()

    ''' <summary>
    ''' Like the sub above, it takes no arguments and returns nothing, so it gives the caller no
    ''' outcome signal.
    ''' </summary>
    Sub Remote_dwarf_clearAnalysisResult()

    Function CANISOFD_Is_Handled() As Boolean

    ''' <summary>
    ''' Both names are passed by value as plain strings; the Boolean return is the only answer.
    ''' </summary>
    Function FunctionExists_in_32bit_DLL(dllname As String, functionname As String) As Boolean

    Function IsLineAvailable(myline As String) As Boolean
    ''' <summary>
    ''' The only String-returning member, so its result replaces nothing in place and must be
    ''' assigned by the caller.
    ''' </summary>
    Function ResetLineNameToAPossibleCase(linea As String) As String

End Interface
