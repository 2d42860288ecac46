' Defines CAN packet and device-location structures and the reasons a control can show for having
' no valid value, plus three standalone helpers for setting up a session. GetIps builds the server
' connection list, GetAvailableLinesList asks the 32-bit agent which CAN speeds can be offered,
' and DllVerify checks that two required DLL entry points exist. The helpers share no state and
' can be called in any order.
Imports EvneZa = GallaNor.EvneZa
Imports Remotable32AgentInterface
Imports LandaVik.LorneNex


Public Module ECTCommunicationModule
    Public Structure TipoPacchettoCan
        Public Idr0 As Int16
        Public Idr1 As Int16
        Public Idr2 As Int16
        Public Idr3 As Int16
        Public Nbytes As Byte
        Public AByte As Int16()

        ''' <summary>
        ''' Must be called before AByte is used. ReDim AByte(7) gives eight elements, indices 0 to
        ''' 7, one for each data byte of a classic CAN frame.
        ''' </summary>
        Sub Initialize()
            ReDim AByte(7)
        End Sub

    End Structure

    ''' <summary>
    ''' CtrlWinClass.NoCommunicationDictionaryID returns these reasons. The numbering runs from 0 to
    ''' 6 in declaration order, so inserting a member shifts every later value.
    ''' </summary>
    Public Enum DisplayErrorReason 'It is useful to display the reason under the curve: NOERROR, DISCONNECTEDFROMSERVER, SERVERISLOCKEDBYANOTHERCLIENT, UNAUTHORIZEDFEATURE,UNKNOWNADDRESS
        NOERROR = 0
        DISCONNECTEDFROMSERVER
        SERVERISLOCKEDBYANOTHERCLIENT
        UNAUTHORIZEDFEATURE
        UNKNOWNADDRESS
        PASSWORDPROTECTEDCALIBRATION
        CANNOTCOMMUNICATE
    End Enum

    Public Structure ID11BIT_SHARED_DeviceVarLocation
        Public MemAddr As UInt32
        Public MemAddrEnd As UInt32
        Public idDevice As Byte
        Public Value As Byte
    End Structure

    Public Structure ID11BIT_NAMED_DeviceVarLocation
        Public Devicename As String
        Public DLV As ID11BIT_SHARED_DeviceVarLocation
    End Structure

    Public Structure ID11BIT_SHARED_DeviceShortInfoExtended
        Public AllMyChannelsAreWorking As Short 'A channel can be disabled if a specific channel is broken
        ' ovvero non presentano il numero di messaggi atteso sulla rete opposta.
        Public idDevice As Byte
        Public protVers As Byte
        Public baseCANId As Integer
        Public maskCANId As Integer
    End Structure

    Public Structure ID11BIT_NAMED_DeviceShortInfoExtended
        Public Devicename As String
        Public DSIE As ID11BIT_SHARED_DeviceShortInfoExtended
    End Structure

    'extended structure
    Public Structure TipoPacchettoCan_Ext
        ''' <summary>
        ''' Same layout as TipoPacchettoCan, but the eight data bytes are named fields, so no
        ''' Initialize call is needed before use.
        ''' </summary>
        Public Idr0, Idr1, Idr2, Idr3 As Int16
        Public Nbytes As Byte
        Public aByte_B0 As Int16
        Public aByte_B1 As Int16
        Public aByte_B2 As Int16
        Public aByte_B3 As Int16
        Public aByte_B4 As Int16
        Public aByte_B5 As Int16
        Public aByte_B6 As Int16
        Public aByte_B7 As Int16
    End Structure

    ''' <summary>
    ''' The list always holds exactly one IxraDex, built from the client IP read from the registry.
    ''' debugfile is passed straight to its constructor.
    ''' </summary>
    Public Function GetIps(ByVal debugfile As Boolean) As List(Of IxraDex)
        Dim retzw As New List(Of IxraDex) 'Creo la nuova serverconnection
        Dim tmp As String = LandaVik.RegistryUtilityModule.CaricaIPClientDaRegistro("")
        Dim neserverne As New IxraDex(tmp, debugfile)
        retzw.Add(neserverne)
        Return retzw
    End Function

    ''This function lists the available CAN lines: 125, 250, 1000 and, when it is handled, CAN FD.
    ''myLines represents the list of available lines.
    Public Sub GetAvailableLinesList(ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface,
                                     ByRef myLines As List(Of String))
        ' The caller's list is replaced, not appended to. The three fixed speeds are always
        ' present.
        myLines = New List(Of String)
        myLines.Add(CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.LINEA_125K))
        myLines.Add(CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.LINEA_250K))
        myLines.Add(CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.LINEA_1000K))
        ' The remote call is tried up to six times. If it throws, the loop waits 500 ms and
        ' retries. Any answer, true or false, reaches Exit For. If all six attempts throw, CAN FD
        ' is simply left out.
        For t As Int32 = 0 To 5
            Try
                If MyRemotable32AgentInterfaceObj.CANISOFD_Is_Handled Then
                    myLines.Add(CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN_FD))
                End If
            Catch
                System.Threading.Thread.Sleep(500)
                Continue For
            End Try
            Exit For
        Next t
    End Sub

    Public Function DllVerify(ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface,
                              ByVal moduleName As String) As Boolean
        Dim dllc As Boolean = True
        ' Both checks always run, so a user can see two message boxes in a row. The result is True
        ' only when both entry points are found.
        If MyRemotable32AgentInterfaceObj.FunctionExists_in_32bit_DLL("ecbclientdll.dll", "ecbObj_isConnected") _
            = False Then
            MsgBox("Unable to find 'EcbClientDLL.dll'!" & vbCrLf & _
                   "Check if the ecbclientdll.dll file and its dependencies exist", _
                   MsgBoxStyle.OkOnly, moduleName)
            dllc = False
        End If
        If MyRemotable32AgentInterfaceObj.FunctionExists_in_32bit_DLL("BinGen.dll", "binaryGenerator") = False Then
            MsgBox("Unable to find 'BinGen.dll'!" & vbCrLf & _
                   "Check if the BinGen.dll file and its dependencies exist", _
                   MsgBoxStyle.OkOnly, moduleName)
            dllc = False
        End If
        Return dllc
    End Function
End Module
