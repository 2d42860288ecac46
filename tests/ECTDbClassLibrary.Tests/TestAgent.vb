' TEMPORARY until issue6 brings 032: an agent that answers which lines exist.
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports Remotable32AgentInterface
Public Class TestAgent
    Inherits RealProxy
    Public Sub New()
        MyBase.New(GetType(IRemotable32AgentInterface))
    End Sub
    Public Shared Function Create() As IRemotable32AgentInterface
        Return CType(New TestAgent().GetTransparentProxy(), IRemotable32AgentInterface)
    End Function
    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim call1 = CType(msg, IMethodCallMessage)
        Dim line As String = CStr(call1.Args(0))
        Dim available = LandaVik.LorneNex.AvailableLines.Contains(line)
        Dim result As Object = If(call1.MethodName = "IsLineAvailable", CObj(available), If(available, line, LandaVik.LorneNex.AvailableLines(0)))
        Return New ReturnMessage(result, Nothing, 0, call1.LogicalCallContext, call1)
    End Function
End Class
