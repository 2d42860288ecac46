Namespace Global.LandaVik

    ''' <summary>
    ''' LandaVik.System, the startup check of the database service. It is built in GallaNor, which every
    ''' caller references: a module named System inside LandaVik's own assembly would hide the System
    ''' namespace from all of LandaVik's files.
    ''' </summary>
    Public Module System
        Private Const ServiceName As String = "ECTDbService"

        ''' <summary>
        ''' True when the database service answers at its IPC address, or when the installed service
        ''' (Windows) could be started. Otherwise the user is told and the result is False.
        ''' </summary>
        Public Function CheckECTDbServiceMain(ByVal applicationName As String, ByVal binFolder As String) As Boolean
            Using starter As New RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass()
                Dim service As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = Nothing
                starter.InitRemoting(service)
                If service IsNot Nothing Then Return True
            End Using
            Try
                Using controller As New Global.System.ServiceProcess.ServiceController(ServiceName)
                    If controller.Status <> Global.System.ServiceProcess.ServiceControllerStatus.Running Then
                        controller.Start()
                        controller.WaitForStatus(Global.System.ServiceProcess.ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
                    End If
                End Using
                Return True
            Catch ex As Exception
                MsgBox("The database service " & ServiceName & " (" & Global.System.IO.Path.Combine(binFolder, ServiceName & ".exe") & ") is not running: " & ex.Message, MsgBoxStyle.Critical, applicationName)
                Return False
            End Try
        End Function

    End Module

End Namespace
