Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' The programming code reads the devices' maps as DeviceRegistry.DevIDVAR: the communication
    ''' object's own map.
    ''' </summary>
    Private ReadOnly Property DeviceRegistry As VallaLin.SyneBex
        Get
            Return _communication
        End Get
    End Property

    ''' <summary>
    ''' DllFunctionChecker.FunctionExists_in_32bit_DLL: the 32-bit agent, which probes the DLLs.
    ''' </summary>
    Private ReadOnly Property DllFunctionChecker As Remotable32AgentInterface.IRemotable32AgentInterface
        Get
            Return _remoteAgent
        End Get
    End Property

    ''' <summary>
    ''' The Windows success code the external programmer and the launch return.
    ''' </summary>
    Private Const ERROR_SUCCESS As Integer = 0

End Class
End Namespace
