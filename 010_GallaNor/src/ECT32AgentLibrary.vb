''' <summary>
''' The link of a program to the hidden 32-bit agent (ECT32Agent.exe in the install Bin folder, serving
''' ipc://TELLARO32AgentIPCPort/TELLARO32AgentServer).
''' </summary>
Public Module ECT32AgentLibrary

    Private Const AgentProcessName As String = "ECT32Agent"
    Private Const AgentStartTimeoutms As Integer = 30000
    ''' <summary>The agent this program started: under Mono a lookup by process name finds no managed program.</summary>
    Private startedAgent As Process

    ''' <summary>
    ''' Starts the agent when it does not run yet, then connects to it: starter and agent are set. True
    ''' when the agent answers; False (agent Nothing) when it can't be started or does not answer.
    ''' </summary>
    Public Function Inizializzazione32AgentRemoting(ByRef starter As Remotable32AgentStartStop.Remotable32AgentStartStopClass,
                                                    ByRef agent As Remotable32AgentInterface.IRemotable32AgentInterface) As Boolean
        If starter Is Nothing Then starter = New Remotable32AgentStartStop.Remotable32AgentStartStopClass()
        starter.InitRemoting(agent)
        If agent IsNot Nothing Then Return True

        If Process.GetProcessesByName(AgentProcessName).Length = 0 Then
            Dim agentExe As String = IO.Path.Combine(LandaVik.Folders.GET_Directory_Installation_ECT("Bin"), AgentProcessName & ".exe")
            If Not IO.File.Exists(agentExe) Then Return False
            Dim startInfo As New ProcessStartInfo(agentExe) With {.WorkingDirectory = IO.Path.GetDirectoryName(agentExe), .WindowStyle = ProcessWindowStyle.Hidden}
            startedAgent = Process.Start(startInfo)
        End If

        ' The agent opens its server a moment after its start: ask again until it answers.
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do While agent Is Nothing AndAlso watch.ElapsedMilliseconds < AgentStartTimeoutms
            Threading.Thread.Sleep(250)
            starter.InitRemoting(agent)
        Loop
        Return agent IsNot Nothing
    End Function

    ''' <summary>Ends every running agent process and the one this program started.</summary>
    Public Sub KillECT32AgentProcess()
        Dim agents As New List(Of Process)(Process.GetProcessesByName(AgentProcessName))
        If startedAgent IsNot Nothing AndAlso Not agents.Exists(Function(p) p.Id = startedAgent.Id) Then agents.Add(startedAgent)
        For Each agentProcess As Process In agents
            Try
                agentProcess.Kill()
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        Next
    End Sub

End Module
