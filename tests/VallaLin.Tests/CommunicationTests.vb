Imports GallaNor
Imports VallaLin

''' <summary>
''' VallaLin's session with the communication server, through the stand-in client (one local
''' server, one interface, one simulated ECU whose memory reads back what was written).
''' </summary>
Public Class CommunicationTests
    Private Const Device As String = "TESTECU"

    ' The registry points the client at this machine; the session opens and one device is described.
    Private Shared Function Connect() As SyneBex
        LandaVik.RegistryUtilityModule.SalvaIPClientInRegistro("127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        Assert.True(comm.SCO_InitComunicazione("VallaLin.Tests"))
        comm.DevIDVAR(Device) = New DeviceMapClass With {.BitRate_Application = 500, .LineString_Application = "CAN",
                                                         .AnswerBaseCANId_Application = &H600, .AskBaseCANId_Application_IDEFI = 1, .LSBMSB = True}
        Return comm
    End Function

    <Fact>
    Public Sub MemoryWrittenIsReadBack()
        Dim comm = Connect()
        Dim data(3) As Byte
        Call New Random().NextBytes(data)
        comm.SCO_WriteCAN_ArrayBytes_Versioni(Device, &H3000UL, data, 0, 4)

        Dim back() As Byte = {}
        Assert.Equal(4, comm.SCO_ReadCAN_ArrayBytes_Versioni(True, Device, &H3000UL, back, 4))
        Assert.Equal(data, back.Skip(1).ToArray())
        Dim value As ULong
        Assert.True(comm.SCO_ReadDataCAN(True, Device, &H3000UL, 4, 0, value, back))
        Assert.Equal(CULng(BitConverter.ToUInt32(data, 0)), value)
        Dim block() As Byte = {}
        Assert.Equal(1S, comm.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(False, Device, &H3000UL, 4, block))
        Assert.Equal(data, block)
        comm.LiberaClientEChiudiServer()
    End Sub

    <Fact>
    Public Sub LineSetupAcceptsTheInterfaceBitRatesOnly()
        Dim comm = Connect()
        Dim changed, lineSet As Byte
        comm.MYsetCANInterfaceParametersApplication(Device, changed, lineSet)
        Assert.Equal({1, 1}, {changed, lineSet})

        ' A K-line rate in baud is set as the interface's rate code.
        comm.DevIDVAR(Device).LineString_Application = "K-LINE"
        comm.DevIDVAR(Device).BitRate_Application = 19200
        comm.MYsetCANInterfaceParametersApplication(Device, changed, lineSet)
        Assert.Equal({1, 1}, {changed, lineSet})

        ' A rate the interface does not have: not set, and the ECU is not read.
        comm.DevIDVAR(Device).LineString_Application = "CAN"
        comm.DevIDVAR(Device).BitRate_Application = 300
        comm.MYsetCANInterfaceParametersApplication(Device, changed, lineSet)
        Assert.Equal(0, changed)
        Dim back() As Byte = {}
        Assert.Equal(-1S, comm.SCO_ReadCAN_ArrayBytes_Versioni(True, Device, &H3000UL, back, 4))
        comm.LiberaClientEChiudiServer()
    End Sub

    <Fact>
    Public Sub AFailedBlockReadIsNoSuccess()
        Dim comm = Connect()
        ' A rate the interface does not have: the ECU is not read, so the block read fails.
        comm.DevIDVAR(Device).BitRate_Application = 300
        Dim back() As Byte = {}
        Assert.False(comm.SCO_ReadNBytesCAN(True, Device, &H3000UL, 4, back))
        comm.LiberaClientEChiudiServer()
    End Sub

    <Fact>
    Public Sub AuthorizationsAreReadWhileConnectedOnly()
        Dim comm = Connect()
        Dim authorizations(31) As Byte
        Assert.True(comm.SCO_LeggiAutorizzazioni(authorizations, True))
        Assert.Equal(SyneBex.RAGIONE_FALLIMENTO.NESSUNA, comm.RisultatoLetturaAutorizzazioni_RagioneFallimento)
        ' The simulated interface's key is blank: it grants no feature.
        Assert.All(authorizations, Sub(b) Assert.Equal(0, b))

        comm.LiberaClientEChiudiServer()
        Assert.False(comm.SCO_LeggiAutorizzazioni(authorizations, True))
        Assert.Equal(SyneBex.RAGIONE_FALLIMENTO.SERVER, comm.RisultatoLetturaAutorizzazioni_RagioneFallimento)
    End Sub
End Class
