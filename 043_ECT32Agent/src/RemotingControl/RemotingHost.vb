' Controls the agent's lifetime. It registers the remoting channels and starts the remote
' controller. It then polls once a second, pumping Windows messages, until a shutdown is
' requested. Finally it ends and disposes the controller.
Namespace RemotingControl

Module RemotingHost

Private isRunning As Boolean
Public StartStopController As Remotable32AgentStartStop.Remotable32AgentStartStopClass
Public AgentInterface As Remotable32AgentInterface.IRemotable32AgentInterface
Public ShutdownRequested As Boolean = False

Public Sub StartRemoting()

  RemotingSetup.RemotingBootstrap.RegisterChannels()

  StartStopController = New Remotable32AgentStartStop.Remotable32AgentStartStopClass()
  StartStopController.InitRemoting(AgentInterface)

  If GallaNor.CommonModuleAC.CheckDev() Then
    AgentInterface.IsLineAvailable("CAN")
  End If

  isRunning = True

  Dim stopwatch As Stopwatch = New Stopwatch()
  stopwatch.Start()
  Do
    ' DoEvents lets the hidden form handle WM_CLOSE, which sets ShutdownRequested.
    Application.DoEvents()
    If ShutdownRequested Then
      Exit Do
    End If
    System.Threading.Thread.Sleep(1000)
  Loop While isRunning

  StopRemoting()

End Sub

Public Sub StopRemoting()

  StartStopController.EndRemoting()
  StartStopController.Dispose()

End Sub


End Module

End Namespace
