' Exposes a communication server, native variable-analysis libraries, a native buffer cipher and
' DLL export probing to remote callers; as a MarshalByRefObject it is reached by reference from
' another application domain or process. ConnectToCommunicationServer must run first, because it
' fills Servers, and the device, address and read methods all work through Servers(0).ECTCommObj.
' InitializeDevice stores device settings in that object's DevIDVAR dictionary under a device key,
' and ReadChannelData and the static-table lookup use the same key. Many methods catch exceptions
' and report failure as False instead of throwing. The analysis wrappers copy a native array of
' structure pointers into parallel managed arrays, and line availability combines a shared list of
' lines with an export check.
Imports Remotable32AgentInterface
Imports GallaNor
Imports System.Numerics
Imports VallaLin

Public Class Remotable32AgentTypeLibClass
    Inherits MarshalByRefObject
    Implements IRemotable32AgentInterface

    ''' <summary>
    ''' Starts empty and is replaced on each connect, and only the first entry is ever used. Before
    ''' a successful connect, Servers(0) throws, which the methods wrapped in Try turn into False.
    ''' </summary>
    Private Servers As New List(Of VallaLin.IxraDex)


    ''' <summary>
    ''' Does nothing beyond the base constructor, so the instance has no server until
    ''' ConnectToCommunicationServer is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub


    ''' <summary>
    ''' Calls LanciaServer first and then SCO_InitComunicazione with the fixed client name
    ''' "ECT32Agent", and returns the init result. An exception from either call, or an empty
    ''' Servers list, gives False.
    ''' </summary>
    Private Function ConnectToServer() As Boolean
        Try
            Servers(0).ECTCommObj.LanciaServer()


            Return Servers(0).ECTCommObj.SCO_InitComunicazione("ECT32Agent")
        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Returns the node's close result. Without a prior connect, Servers(0) throws and the result
    ''' is False.
    ''' </summary>
    Private Function DisconnectFromServer() As Boolean
        Try
            Return Servers(0).CloseCommunicationWithTheNode
        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' The debug flag is used only by GetIps. The parallel-communication variables on the first
    ''' server are set up before ConnectToServer runs. A False from the connect is logged with code
    ''' 53, the same code used for an exception, so the log entry is the only way to tell the two
    ''' apart.
    ''' </summary>
    Public Function ConnectToCommunicationServer(debugfile_parameter As Boolean) As Boolean Implements IRemotable32AgentInterface.ConnectToCommunicationServer
        Try
            ' GetIps replaces this empty list on the next line. If GetIps throws, Servers stays
            ' empty, and later calls that index Servers(0) fail.
            Servers = New List(Of VallaLin.IxraDex)
            Servers = ECTCommunicationModule.GetIps(debugfile_parameter)
            Servers(0).ECTCommObj.InizializzaVariabiliComunicazioneParallela()
            Dim returnBool As Boolean = ConnectToServer()
            If returnBool = False Then
                MessageModule.SendDebugMessage(53, "Error while trying to init communication")
            End If
            Return returnBool
        Catch ex As Exception
            GallaNor.MessageModule.SendDebugMessage(53, "Error while trying to connect to communication server:" + ex.Message)
            Return False

        End Try


    End Function

    Public Function DisconnectFromCommunicationServer() As Boolean Implements IRemotable32AgentInterface.DisconnectFromCommunicationServer
        Return DisconnectFromServer()
    End Function

    ''' <summary>
    ''' Declare uses ANSI string marshaling by default, which matches the ANSI LoadLibraryA entry
    ''' point. These three kernel32 imports serve only FunctionExists_in_32bit_DLL.
    ''' </summary>
    Private Declare Function LoadLibraryA Lib "kernel32.dll" (ByVal filename As String) As IntPtr

    ' Import the GetProcAddress API function.
    Private Declare Function GetProcAddress Lib "kernel32.dll" (ByVal hLibModule As IntPtr,
     ByVal lpProcName As String) As IntPtr

    ' Import the FreeLibrary API function.
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Boolean

    ''' <summary>
    ''' Copies every argument into a new DeviceMapClass, forces the requested location to 0 and the
    ''' line and bitrate states to True, and registers the object on the first server. It returns
    ''' True whenever no exception occurs, including when the key already existed. It returns False
    ''' when anything throws, for example when no connection has been made.
    ''' </summary>
    Public Function InitializeDevice(
        FullDevicePath As String,
        bitrate_Application As Integer,
        databitrate_Application As Integer,
        lineString_Application As String,
        bitrate_Kernel As Integer,
        databitrate_Kernel As Integer,
        lineString_Kernel As String,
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
        SourceIDAddress As Long) As Boolean _
        Implements IRemotable32AgentInterface.InitializeDevice
        Try
            Dim ThisDevice As New DeviceMapClass
            ThisDevice.SetDevice(FullDevicePath)

            ' The key comes from the path set on the line above, so SetDevice must run before it
            ' is read.
            Dim DeviceKeyWithOrWithoutMultiDeviceId As String = ThisDevice.GetDeviceKeyWithOrWithoutMultiDeviceId
            ThisDevice.StRequestedLocation = 0
            ThisDevice.LineState_Application = True
            ThisDevice.LIneState_Kernel = True
            ThisDevice.BitRate_Application = bitrate_Application
            ThisDevice.DataBitRate_Application = databitrate_Application
            ThisDevice.BitRate_Kernel = bitrate_Kernel
            ThisDevice.DataBitRate_Kernel = databitrate_Kernel
            ThisDevice.BitRateState_Application = True
            ThisDevice.BitRateState_Kernel = True
            ThisDevice.LineString_Application = lineString_Application
            ThisDevice.LineString_Kernel = lineString_Kernel
            ThisDevice.KernelID = KernelID
            ThisDevice.ProtocolType = ProtocolType
            ThisDevice.FrameDelay = FrameDelay
            ThisDevice.EcuInfo = EcuInfo
            ThisDevice.NewKernel = NewKernel
            ThisDevice.App_Extended_CAN_Id_Flag = App_Extended_CAN_Id_Flag
            ThisDevice.Kernel_Extended_CAN_Id_Flag = Kernel_Extended_CAN_Id_Flag
            ThisDevice.AskBaseCANId_Application = AskBaseCANId_Application
            ThisDevice.AskBaseCANId_Kernel = AskBaseCANId_Kernel
            ThisDevice.AnswerBaseCANId_Application = AnswerBaseCANId_Application
            ThisDevice.AnswerBaseCANId_Kernel = AnswerBaseCANId_Kernel
            ThisDevice.AskBaseCANId_Application_IDEFI = AskBaseCANId_Application_IDEFI
            ThisDevice.AskBaseCANId_Kernel_IDEFI = AskBaseCANId_Kernel_IDEFI
            ThisDevice.Extended_CAN_Id_MS18BITS_Application = Extended_CAN_Id_MS18BITS_Application
            ThisDevice.Extended_CAN_Id_MS18BITS_Kernel_ToECU = Extended_CAN_Id_MS18BITS_Kernel_ToECU
            ThisDevice.Extended_CAN_Id_MS18BITS_Kernel_ToPC = Extended_CAN_Id_MS18BITS_Kernel_ToPC
            ThisDevice.LSBMSB = LSBMSB
            ThisDevice.ForceTSAddressToMSBLSB = ForceTSAddressToMSBLSB
            ThisDevice.ElfOriented = ElfOriented
            ThisDevice.AddressMapLocation = AddressMapLocation
            ThisDevice.SourceName = SourceName

            ThisDevice.SourceIDName = SourceIDName
            ThisDevice.SourceIDSize = SourceIDSize
            ThisDevice.SourceIDValue = SourceIDValue
            ThisDevice.SourceIDAddress = SourceIDAddress

            ' On a duplicate key the earlier device object is kept and the settings built above
            ' are discarded silently.
            If Not Servers(0).ECTCommObj.DevIDVAR.ContainsKey(DeviceKeyWithOrWithoutMultiDeviceId) Then Servers(0).ECTCommObj.DevIDVAR.Add(DeviceKeyWithOrWithoutMultiDeviceId, ThisDevice)
            Return True

        Catch ex As Exception
            Return False

        End Try


    End Function

    ''' <summary>
    ''' The return value only tells whether the server call completed; isok and Address carry the
    ''' server's own answer.
    ''' </summary>
    Public Function GetStaticTableStartAddress(
        DeviceKeyWithOrWithoutMultiDeviceId As String,
        ByRef isok As Boolean,
        ByRef Address As Long
        ) As Boolean Implements IRemotable32AgentInterface.GetStaticTableStartAddress
        ' Both outputs are reset first, so on an exception the caller sees isok False and Address
        ' 0 next to a False return.
        isok = False
        Address = 0
        Try
            ' The new instance is replaced by the server's returned value on the next line.
            Dim z As New AddressS
            z = Servers(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, DeviceKeyWithOrWithoutMultiDeviceId, False, True)
            Address = z.ReadOnlyAddressValue
            isok = z.IsOK
            Return True

        Catch ex As Exception

            Return False
        End Try

    End Function


    ''' <summary>
    ''' Resolves a static-table variable's address, reads its bytes through the server and formats
    ''' them into value. hexaddress and overalllenght go both ways: in ELF mode a non-blank hex
    ''' input and its length set the address and size. On a failed address check or read, both
    ''' strings become "#", the length becomes 0, and the method returns False. There is no Try
    ''' here, so exceptions such as a device key missing from DevIDVAR reach the caller.
    ''' </summary>
    Public Function ReadChannelData(
        CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId As String,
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
    ByRef CANRxBuffer As Byte()) As Boolean _
    Implements IRemotable32AgentInterface.ReadChannelData

        Dim handle As New CtrlWinClass
        Dim timevalue As ULong = 0
        Dim LenDati_unused As Integer
        Dim isOnline As Boolean
        handle.DbMisBasePuro_set(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId)

        ' The float flag is checked before signed: float gives 3, signed integer gives 2 and
        ' unsigned gives 1. The default branch of the representation switch later tests for 3.
        If float = True Then
            handle.DtbELFVarType = 3
        Else

            If signed = True Then
                handle.DtbELFVarType = 2
            Else
                handle.DtbELFVarType = 1
            End If

        End If

        ' The variable is located by its index in the static table rather than by name.
        handle.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.STATIC_TABLE_VAR

        handle.VarAddressAndSize.VarSource.StaticTableIndex = statictableindex

        Dim AddressS As AddressS


        ' With a blank hex string the source is reset through Initialize. Otherwise it takes the
        ' parsed address, and the incoming overalllenght becomes both the designed and the custom
        ' size. The static-table start is queried afterwards, and if it is not OK the source is
        ' re-initialized, discarding the address just set.
        If elforiented = True Then
            If Trim(hexaddress) = "" Then
                handle.VarAddressAndSize.VarSource.Initialize()
            Else
                handle.VarAddressAndSize.VarSource.FullAddressProperty(True).SetAddress((LandaVik.StringModule.ValEsa(hexaddress)))
                handle.VarAddressAndSize.VarSource.VariableDesignedSize(True) = overalllenght
                handle.VarAddressAndSize.VarSource.CustomSize(True) = handle.VarAddressAndSize.VarSource.VariableDesignedSize(True)
            End If
            'Analisi statica 
            AddressS = Servers(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId, False, True)
            If Not AddressS.IsOK() Then
                handle.VarAddressAndSize.VarSource.Initialize()
            End If


        Else
            'Analisi statica 

            Servers(0).ECTCommObj.DevIDVAR(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId).StaticTableStartAddress.Initialize()

            ' In non-ELF mode the device's stored static-table start is re-initialized first, and
            ' the server then resolves the real address into handle. Both steps require the key to
            ' be present in DevIDVAR.
            Servers(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(True, handle)
        End If
        'Analisi statica 

        If Not handle.VarAddressAndSize.VarSource.FullAddressProperty(True).IsOK() Then
            ' This failure and the offline failure below set the outputs the same way, so callers
            ' cannot tell them apart from the outputs.
            hexaddress = "#"
            value = "#"
            overalllenght = 0
            Return False
        End If
        ' The resolved address is returned in "0x" form, padded by FixedSizeAddressHex with 4 as
        ' its size argument, and the length becomes the resolved designed size.
        hexaddress = String.Format("0x{0}", LandaVik.StringModule.FixedSizeAddressHex(handle.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue(), 4))
        overalllenght = handle.VarAddressAndSize.VarSource.VariableDesignedSize(True)
        ' The buffer is emptied before the read, so no bytes from a previous call survive if the
        ' read supplies fewer.
        Array.Resize(CANRxBuffer, 0)
        ' A False from the read is treated as offline and produces the "#" outputs.
        isOnline = Servers(0).ECTCommObj.SCO_ReadDataCAN(True, CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId, handle.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue(), handle.VarAddressAndSize.VarSource.VariableDesignedSize(True), LenDati_unused, timevalue, CANRxBuffer)
        If isOnline = False Then
            hexaddress = "#"
            value = "#"
            overalllenght = 0
            Return False
        End If

        Dim substring As String
        ' Codes 1280 and 512 both give "0x" plus hex, but only 1280 uses the device's LSBMSB
        ' order, while 512 always passes False. Code 768 passes the hex to BIN_FROM_HEX, and 1024
        ' passes it to STRING_FROM_HEX with the byte size. Any other code is formatted as a
        ' number.
        Select Case representationtype
            Case 1280
                substring = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(handle.VarAddressAndSize.VarSource.VariableDesignedSize(True), Servers(0).ECTCommObj.DevIDVAR(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId).LSBMSB, CANRxBuffer)
                value = "0x" & substring
            Case 512
                substring = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(handle.VarAddressAndSize.VarSource.VariableDesignedSize(True), False, CANRxBuffer)
                value = "0x" & substring
            Case 768
                substring = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(handle.VarAddressAndSize.VarSource.VariableDesignedSize(True), False, CANRxBuffer)
                value = LandaVik.StringModule.BIN_FROM_HEX(substring)
            Case 1024
                substring = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(handle.VarAddressAndSize.VarSource.VariableDesignedSize(True), False, CANRxBuffer)
                value = LandaVik.StringModule.STRING_FROM_HEX(substring, handle.VarAddressAndSize.VarSource.VariableDesignedSize(True))
            Case Else
                ' For floats, only sizes 4 and 8 are read from the buffer in the device's byte
                ' order; any other size scales 0. Both numeric paths build the converter from g1,
                ' o1, g2 and o2, with the remaining arguments fixed.
                Dim lValOriginal As Double
                If handle.DtbELFVarType = 3 Then
                    Select Case handle.VarAddressAndSize.VarSource.VariableDesignedSize(True)
                        Case 4, 8
                            Dim ISOK As Boolean
                            lValOriginal = MathModule.GeneralReadFloatDataFromBuffer(CANRxBuffer, handle.VarAddressAndSize.VarSource.VariableDesignedSize(True), Servers(0).ECTCommObj.DevIDVAR(CurrentLoadedDbDataSet_DeviceKeyWithOrWithoutMultiDeviceId).LSBMSB, ISOK)
                        Case Else
                            lValOriginal = 0

                    End Select
                    Dim myconverter As New ScaleConverter(g1, o1, g2, o2,
                                                1, 0, 1, 0, 0, 0, 0)

                    lValOriginal = myconverter.IngOrigToScaledIng_X_Single(lValOriginal)
                    value = LandaVik.StringModule.VB6_Formatxx(lValOriginal, format)

                Else
                    Dim myconverter As New ScaleConverter(g1, o1, g2, o2,
                                                1, 0, 1, 0, 0, 0, 0)

                    ' The last argument is True only when representationtype is 256. The scaled
                    ' Decimal is formatted with the caller's format string.
                    Dim xy As Decimal = myconverter.BintoingDecimal_X(timevalue, handle.VarAddressAndSize.VarSource.VariableDesignedSize(True), representationtype = 256)
                    value = LandaVik.StringModule.VB6_Formatxx(xy, format)

                End If
        End Select
        Return True

    End Function

    ''' <summary>
    ''' Creates the native cipher state, keys it with initString and its length, asks the library
    ''' for the output size and encrypts into a buffer of that size. The native status codes are not
    ''' checked, so True means only that nothing threw. For a 10-byte input, inbuflen is 10 and
    ''' encryptedBuffer gets bfObjSizeNewBuffer(10) bytes. An empty or Nothing input throws at
    ''' UBound or inBuffer(0) and returns False.
    ''' </summary>
    Public Function BlowFishEncrypt(initString As String,
        inBuffer As Byte(),
        ByRef encryptedBuffer As Byte()) As Boolean _
        Implements IRemotable32AgentInterface.BlowFishEncrypt
        Dim created As Boolean = False
        Try
            Dim r1 As Short
            Dim s1 As Short
            Dim inbuflen As Integer
            Dim outbuflen As Integer

            r1 = bfObjCreate
            ' The created flag makes the Catch call bfObjDestroy only when creation succeeded. It
            ' is cleared before the normal destroy, so a throwing destroy is not repeated.
            created = True
            s1 = bfObjInit(initString, Len(initString))

            inbuflen = UBound(inBuffer) + 1

            outbuflen = bfObjSizeNewBuffer(inbuflen)
            ReDim encryptedBuffer(outbuflen - 1)
            ' Passing the first elements ByRef gives the native code the address where each
            ' array's data starts.
            s1 = bfObjEncryptBuffer(inBuffer(0), inbuflen, encryptedBuffer(0), outbuflen)

            created = False
            s1 = bfObjDestroy()
            Return True
        Catch ex As Exception
            If created Then bfObjDestroy()
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Allocates the output at the input length, lets the native call report the real length
    ''' through outbuflen, and trims to it. For example, a 16-byte input whose decryption reports 13
    ''' returns a 13-byte array. If outbuflen stays 0, ReDim to -1 yields an empty array.
    ''' </summary>
    Public Function BlowFishDecrypt(
        initString As String,
        inBuffer As Byte(),
        ByRef decryptedBuffer As Byte()) As Boolean _
        Implements IRemotable32AgentInterface.BlowFishDecrypt
        Dim outbuflen As Integer
        Dim created As Boolean = False
        Try
            Dim r1 As Short
            Dim inbuflen As Integer

            inbuflen = UBound(inBuffer) + 1
            r1 = bfObjCreate()
            created = True
            bfObjInit(initString, Len(initString)) 'CUSTOM KEY !!!
            ReDim decryptedBuffer(inbuflen - 1)
            bfObjDecryptBuffer(inBuffer(0), inbuflen, decryptedBuffer(0), outbuflen)
            ReDim Preserve decryptedBuffer(outbuflen - 1)
            created = False
            bfObjDestroy()
            Return True
        Catch ex As Exception
            If created Then bfObjDestroy()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Forwards directly to the native clear entry point of the est library, with no exception
    ''' handling.
    ''' </summary>
    Public Sub Remote_est_clearAnalysisResult() Implements IRemotable32AgentInterface.Remote_est_clearAnalysisResult
        est_clearAnalysisResult()
    End Sub

    Public Sub Remote_dwarf_clearAnalysisResult() Implements IRemotable32AgentInterface.Remote_dwarf_clearAnalysisResult
        dwarf_clearAnalysisResult()
    End Sub
    ''' <summary>
    ''' Passes the first byte of VarDaIndividuare_Buffer by reference along with the name and size.
    ''' The native call fills est_version, ArraySize, VarDaIndividuare_Address and Status, and
    ''' returns a pointer to ArraySize structure pointers, which the helper unpacks. True means no
    ''' exception; Status carries the native outcome. An empty or Nothing buffer throws at element 0
    ''' and returns False.
    ''' </summary>
    Public Function Remote_est_doAnalysisAllVars(
                         FileName As String,
                         ByRef est_version As Integer,
                         ByRef ArraySize As Integer,
                         VarDaIndividuare_Name As String,
                         ByRef VarDaIndividuare_Buffer As Byte(),
                         VarDaIndividuare_Buffersize As Integer,
                         ByRef VarDaIndividuare_Address As Integer,
                         ByRef Status As Integer,
                         ByRef Result_name() As String,
                         ByRef Result_address() As Long,
                         ByRef Result_byteSize() As Long,
                         ByRef Result_bitOffset() As Long,
                         ByRef Result_bitSize() As Long,
                         ByRef Result_flagBitValue() As Byte,
                         ByRef Result_flagELFVarType() As Byte,
                         ByRef Result_flagStatic() As Byte,
                         ByRef Result_moduleName() As String,
                         ByRef Result_functionName() As String
                         ) As Boolean Implements IRemotable32AgentInterface.Remote_est_doAnalysisAllVars
        Try

            Dim result_buf As IntPtr = est_doAnalysisAllVars(FileName, est_version, ArraySize, VarDaIndividuare_Name, VarDaIndividuare_Buffer(0), VarDaIndividuare_Buffersize, VarDaIndividuare_Address, Status)
            estanalysis_ArrayReturned_copyToMe(result_buf, ArraySize, Result_name, Result_address, Result_byteSize, Result_bitOffset, Result_bitSize, Result_flagBitValue, Result_flagELFVarType, Result_flagStatic, Result_moduleName, Result_functionName)


            Return True

        Catch ex As Exception

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same flow as the est variant, but against the dwarf library. It uses the same copy helper,
    ''' so both libraries must return ElfObjectType records in the same layout.
    ''' </summary>
    Public Function Remote_dwarf_doAnalysisAllVars(
                         FileName As String,
                         ByRef Dwarf_version As Integer,
                         ByRef ArraySize As Integer,
                         VarDaIndividuare_Name As String,
                         ByRef VarDaIndividuare_Buffer As Byte(),
                         VarDaIndividuare_Buffersize As Integer,
                         ByRef VarDaIndividuare_Address As Integer,
                         ByRef Status As Integer,
                         ByRef Result_name() As String,
                         ByRef Result_address() As Long,
                         ByRef Result_byteSize() As Long,
                         ByRef Result_bitOffset() As Long,
                         ByRef Result_bitSize() As Long,
                         ByRef Result_flagBitValue() As Byte,
                         ByRef Result_flagELFVarType() As Byte,
                         ByRef Result_flagStatic() As Byte,
                         ByRef Result_moduleName() As String,
                         ByRef Result_functionName() As String
                         ) As Boolean Implements IRemotable32AgentInterface.Remote_dwarf_doAnalysisAllVars
        Try

            Dim result_buf As IntPtr = dwarf_doAnalysisAllVars(FileName, Dwarf_version, ArraySize, VarDaIndividuare_Name, VarDaIndividuare_Buffer(0), VarDaIndividuare_Buffersize, VarDaIndividuare_Address, Status)
            estanalysis_ArrayReturned_copyToMe(result_buf, ArraySize, Result_name, Result_address, Result_byteSize, Result_bitOffset, Result_bitSize, Result_flagBitValue, Result_flagELFVarType, Result_flagStatic, Result_moduleName, Result_functionName)


            Return True

        Catch ex As Exception

            Return False
        End Try

    End Function

    ''' <summary>
    ''' ss points to sn native pointers, each to one ElfObjectType. Each structure is marshaled and
    ''' its fields are written at the same index of the parallel arrays. For sn = 3, three pointers
    ''' are read and every array ends with indexes 0 to 2.
    ''' </summary>
    Private Shared Sub estanalysis_ArrayReturned_copyToMe(
                        ss As IntPtr,
                        sn As Integer,
                        ByRef Result_name() As String,
                        ByRef Result_address() As Long,
                        ByRef Result_byteSize() As Long,
                        ByRef Result_bitOffset() As Long,
                        ByRef Result_bitSize() As Long,
                        ByRef Result_flagBitValue() As Byte,
                        ByRef Result_flagELFVarType() As Byte,
                        ByRef Result_flagStatic() As Byte,
                        ByRef Result_moduleName() As String,
                        ByRef Result_functionName() As String
                        )
        Dim inPointersArray() As IntPtr

        ' When sn is 0 or negative, nothing is read, and the caller's arrays keep whatever they
        ' held before.
        If sn > 0 Then
            ReDim inPointersArray(sn - 1)
            Runtime.InteropServices.Marshal.Copy(ss, inPointersArray, 0, sn)
            ' ReDim Preserve accepts arrays that are Nothing and sizes each to exactly sn, so
            ' entries left from an earlier, longer call are dropped.
            ReDim Preserve Result_name(sn - 1)
            ReDim Preserve Result_address(sn - 1)
            ReDim Preserve Result_byteSize(sn - 1)
            ReDim Preserve Result_bitOffset(sn - 1)
            ReDim Preserve Result_bitSize(sn - 1)
            ReDim Preserve Result_flagBitValue(sn - 1)
            ReDim Preserve Result_flagELFVarType(sn - 1)
            ReDim Preserve Result_flagStatic(sn - 1)
            ReDim Preserve Result_moduleName(sn - 1)
            ReDim Preserve Result_functionName(sn - 1)

            For i As Integer = 0 To sn - 1

                Dim mymystructure As TorriRix.ECTSharedEnumAndTypes.ElfObjectType = Runtime.InteropServices.Marshal.PtrToStructure(inPointersArray(i), GetType(TorriRix.ECTSharedEnumAndTypes.ElfObjectType))

                Result_name(i) = mymystructure.Name
                Result_address(i) = mymystructure.Address
                Result_byteSize(i) = mymystructure.byteSize
                Result_bitOffset(i) = mymystructure.bitOffset
                Result_bitSize(i) = mymystructure.bitSize
                Result_flagBitValue(i) = mymystructure.flagBitValue
                Result_flagELFVarType(i) = mymystructure.flagELFVarType
                Result_flagStatic(i) = mymystructure.flagStatic
                Result_moduleName(i) = mymystructure.moduleName
                Result_functionName(i) = mymystructure.functionName

            Next
        End If
    End Sub
    ''' <summary>
    ''' Uses And rather than AndAlso, so both probes run and EcbClientDLL.dll is loaded and freed
    ''' twice. The result is True only if both exports are found.
    ''' </summary>
    Public Function CANISOFD_Is_Handled() As Boolean Implements IRemotable32AgentInterface.CANISOFD_Is_Handled
        Return FunctionExists_in_32bit_DLL("EcbClientDLL.dll", "ecbObj_CANInitialize") And FunctionExists_in_32bit_DLL("EcbClientDLL.dll", "ecbObj_CANFilter")

    End Function


    ''' <summary>
    ''' The implicit return value starts as False and stays False when the library cannot be loaded
    ''' or an exception occurs. A successful load is always followed by FreeLibrary, so the probe
    ''' does not leave the library mapped.
    ''' </summary>
    Public Function FunctionExists_in_32bit_DLL(dllname As String, functionname As String) As Boolean Implements IRemotable32AgentInterface.FunctionExists_in_32bit_DLL

        Dim hLib As IntPtr = IntPtr.Zero
        ' Assume the library function isn't available

        'try To load function dynamically using LoadLibrary & GetProcAddress
        Try
            hLib = LoadLibraryA(dllname) 'Save the handle to the library

            ' If we successfully loaded the library, then search 
            'for the function
            If hLib <> IntPtr.Zero Then
                ' Retrieve the function address from the library
                Dim pFn As IntPtr = GetProcAddress(hLib, functionname)
                If pFn = IntPtr.Zero Then
                    ' Function cannot be found"
                    FunctionExists_in_32bit_DLL = False


                Else
                    ' Function was found"
                    FunctionExists_in_32bit_DLL = True
                End If

                ' Unload the library containing the function
                FreeLibrary(hLib)
            End If



        Catch ex As Exception
            ' If an exception occurs it is very important to unload the
            'library
            If hLib <> IntPtr.Zero Then
                ' A failure while freeing in the error path is ignored so the default False is
                ' still returned.
                Try
                    FreeLibrary(hLib)
                Catch
                End Try
            End If
        End Try

    End Function

    ''' <summary>
    ''' The four analysis imports share one signature: a file name, version, count and status out,
    ''' and a name, first buffer byte, size and known address in.
    ''' </summary>
    Public Declare Function dwarf_doAnalysis Lib "lib_dwarf_analyze.dll" (
                         ByVal FileName As String,
                         ByRef Dwarf_version As Integer,
                         ByRef ArraySize As Integer,
                         ByVal Nome As String,
                         ByRef buffer As Byte,
                         ByVal Buffersize As Integer,
                         ByRef AddressVarNota As Integer,
                         ByRef Status As Integer
                             ) As IntPtr
    Public Declare Function dwarf_doAnalysisAllVars Lib "lib_dwarf_analyze.dll" (
                         ByVal FileName As String,
                         ByRef Dwarf_version As Integer,
                         ByRef ArraySize As Integer,
                         ByVal Nome As String,
                         ByRef buffer As Byte,
                         ByVal Buffersize As Integer,
                         ByRef AddressVarNota As Integer,
                         ByRef Status As Integer
                             ) As IntPtr
    Public Declare Sub dwarf_clearAnalysisResult Lib "lib_dwarf_analyze.dll" ()
    Public Declare Function est_doAnalysis Lib "lib_est_analyze.dll" (
                         ByVal FileName As String,
                         ByRef est_version As Integer,
                         ByRef ArraySize As Integer,
                         ByVal Nome As String,
                         ByRef buffer As Byte,
                         ByVal Buffersize As Integer,
                         ByRef AddressVarNota As Integer,
                         ByRef Status As Integer
                             ) As IntPtr
    Public Declare Function est_doAnalysisAllVars Lib "lib_est_analyze.dll" (
                         ByVal FileName As String,
                         ByRef est_version As Integer,
                         ByRef ArraySize As Integer,
                         ByVal Nome As String,
                         ByRef buffer As Byte,
                         ByVal Buffersize As Integer,
                         ByRef AddressVarNota As Integer,
                         ByRef Status As Integer
                             ) As IntPtr
    Public Declare Sub est_clearAnalysisResult Lib "lib_est_analyze.dll" ()


    ''' <summary>
    ''' Create, Init and Destroy take no handle, so every call works on state kept inside the DLL
    ''' rather than on an object this class holds.
    ''' </summary>
    Private Declare Function bfObjCreate Lib "elveno_bf.dll" () As Short
    Private Declare Function bfObjDestroy Lib "elveno_bf.dll" () As Short

    Private Declare Function bfObjInit Lib "elveno_bf.dll" (
     ByVal p0 As String,
     ByVal p1 As Short
         ) As Short

    Private Declare Function bfObjSizeNewBuffer Lib "elveno_bf.dll" (
     ByVal p0 As Integer
         ) As Integer

    ''' <summary>
    ''' p3 is ByRef so the decrypt call can report the output length back. The same signature is
    ''' used for encryption.
    ''' </summary>
    Private Declare Function bfObjEncryptBuffer Lib "elveno_bf.dll" (
    ByRef p0 As Byte,
     ByVal p1 As Integer,
    ByRef p2 As Byte,
    ByRef p3 As Integer
        ) As Short

    Private Declare Function bfObjDecryptBuffer Lib "elveno_bf.dll" (
    ByRef p0 As Byte,
     ByVal p1 As Integer,
    ByRef p2 As Byte,
    ByRef p3 As Integer
        ) As Short
    ''' <summary>
    ''' A line must appear in AvailableLines. The RP1210 line additionally needs both EcbClientDLL
    ''' exports, so it is reported unavailable on a system whose DLL lacks them, even when it is
    ''' listed.
    ''' </summary>
    Public Function IsLineAvailable(myline As String) As Boolean Implements IRemotable32AgentInterface.IsLineAvailable
        'The first condition is that the line name is inside the available lines list
        'but for a specific kind of line there is a further condition
        'the result of this function should be given to functional checks

        Dim ret As Boolean
        If LandaVik.LorneNex.AvailableLines.Contains(myline) = True Then
            If myline = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLine_RP1210) Then
                ret = CANISOFD_Is_Handled()
            Else
                ret = True
            End If
        Else
            ret = False
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Returns the name unchanged when it is available, otherwise the first listed line. An empty
    ''' AvailableLines list makes the fallback throw, because there is no Try here.
    ''' </summary>
    Public Function ResetLineNameToAPossibleCase(linea As String) As String Implements IRemotable32AgentInterface.ResetLineNameToAPossibleCase
        If IsLineAvailable(linea) = True Then
            ResetLineNameToAPossibleCase = linea
        Else
            ResetLineNameToAPossibleCase = LandaVik.LorneNex.AvailableLines(0)
        End If
    End Function
End Class
