Imports System.IO

Namespace ProfileScanning
''' <summary>
''' Finds the workspaces that belong to a profile: the workspace files (*.XML in the workspace
''' folder) whose Profile element holds the profile's name.
''' </summary>
Module ProfileFileScanner

    ''' <summary>
    ''' Adds the full path of each workspace file of ProfileName to Files. The name is compared
    ''' without regard to case.
    ''' </summary>
    Public Sub ScanForProfile(ByVal ProfileName As String, ByRef Files As Collection)
        Dim folder As String = LandaVik.Folders.Directory_Workspaces_ECT()
        If Not Directory.Exists(folder) Then Exit Sub
        For Each fileName As String In Directory.GetFiles(folder, "*.XML")
            If File.ReadAllText(fileName).IndexOf("<Profile>" & ProfileName & "</Profile>", StringComparison.OrdinalIgnoreCase) >= 0 Then Files.Add(fileName)
        Next
    End Sub

End Module
End Namespace
