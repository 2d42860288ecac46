Namespace Global.LandaVik

    ''' <summary>
    ''' LandaVik.System, the startup check of the database service. It is built in GallaNor, which every
    ''' caller references: a module named System inside LandaVik's own assembly would hide the System
    ''' namespace from all of LandaVik's files.
    ''' </summary>
    Public Module System
        Private Const ServiceName As String = "ECTDbService"

        ''' <summary>
        ''' True when the database service (ECTDbService) runs, or has been started from binFolder.
        ''' When it is not installed there, the user is told and the result is False.
        ''' </summary>
        Public Function CheckECTDbServiceMain(ByVal applicationName As String, ByVal binFolder As String) As Boolean
            If Process.GetProcessesByName(ServiceName).Length > 0 Then Return True
            Dim serviceExe As String = Global.System.IO.Path.Combine(binFolder, ServiceName & ".exe")
            If Global.System.IO.File.Exists(serviceExe) AndAlso ProcessAndWindowModule.ExecProcessAndLetGo(serviceExe) Then Return True
            MsgBox("The database service " & ServiceName & " is not installed in " & binFolder, MsgBoxStyle.Critical, applicationName)
            Return False
        End Function

    End Module

End Namespace
