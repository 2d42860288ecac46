' Resolves the program's data directory once and caches it in a module field, then builds fixed
' subfolders under it. The first call to GET_Directory_Data_ECT picks a candidate from the layout
' of the installation path and then prefers any directory already stored in the shared settings
' store. If nothing is stored yet, it saves that candidate there. SET_Directory_Data_ECT
' overwrites both the store and the cache. The Common, Logfiles and Workspace helpers build on
' that result and create their folder if it is missing.
Imports System.IO
Imports Microsoft.Win32

Public Module Folders

    ''' <summary>
    ''' Cache of the resolved data directory, where empty means not yet resolved. Once it is set,
    ''' GET_Directory_Data_ECT returns it without reading the registry or the settings store again.
    ''' </summary>
    Private myECTDatadir As String = ""

    Public Function GET_Directory_Installation_ECT(Optional ByVal subfolder As String = "") As String
        If subfolder = "" Then
            Return CStr(GetECTClientSettingRegistryValue(True, "Path", Nothing))
        Else
            ' The Replace call collapses doubled separators. For example, an installation path
            ' "C:\App\" with subfolder "Bin" first gives "C:\App\\Bin", which becomes
            ' "C:\App\Bin".
            Return Replace(CStr(GetECTClientSettingRegistryValue(True, "Path", Nothing)) & "\" & subfolder, "\\", "\")
        End If
    End Function

    Public Function GET_Directory_Data_ECT(Optional ByVal subfolder As String = "") As String

        Dim mainInstallDirectory As String
        Dim betterInstallDirectory As String

        ' Se già codificato all'avvio di ECT lo forza qua, vedi Form3
        If myECTDatadir <> "" Then
            If subfolder = "" Then
                Return myECTDatadir
            Else
                Return Path.Combine(myECTDatadir, subfolder)
            End If
        End If

        ' Recupera la directory di installazione
        mainInstallDirectory = GET_Directory_Installation_ECT()

        ' Directory in C:\ProgramData
        betterInstallDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "PelreRen", "ECT")

        Dim dataDirectoryToBeUsedToStoreSettings As String = ""

        ' And evaluates both Exists checks, and both Device and User must exist before the
        ' installation directory is used as is. Otherwise a path under Program Files (x86),
        ' compared case-insensitively, switches to the common application data folder, and any
        ' other path is kept.
        If Directory.Exists(Path.Combine(mainInstallDirectory, "Device")) And
           Directory.Exists(Path.Combine(mainInstallDirectory, "User")) Then
            ' ECT Is currently installed in the newest configuration.
            dataDirectoryToBeUsedToStoreSettings = mainInstallDirectory
        Else
            ' ECT Is currently installed in previous (and incorrect) configuration.
            If mainInstallDirectory.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), StringComparison.OrdinalIgnoreCase) Then
                ' Use new path In C:\ProgramData
                dataDirectoryToBeUsedToStoreSettings = betterInstallDirectory
            Else
                ' Keep using existing installation directory.
                dataDirectoryToBeUsedToStoreSettings = mainInstallDirectory
            End If
        End If

        ' Usa la directory dati salvata da installazioni precedenti come prima scelta
        Dim SettingFile As New ECTGPSettings(Environment.SpecialFolder.CommonApplicationData, "ECTSharedSettings")

        ' A stored value wins over the candidate just computed. A directory saved by an earlier
        ' run therefore stays in use even if the installation layout has changed since then.
        myECTDatadir = SettingFile.GetSetting("Directory", "Data", "").settingValue

        If myECTDatadir = "" Then
            ' it has Not previously been saved, So save it.
            SettingFile.SetSetting("Directory", "Data", New AppLevelECTSetting(dataDirectoryToBeUsedToStoreSettings))
            myECTDatadir = dataDirectoryToBeUsedToStoreSettings
        End If

        ' Aggiunge la parte finale se richiesta
        If subfolder = "" Then
            Return myECTDatadir
        Else
            Return Path.Combine(myECTDatadir, subfolder)
        End If

    End Function

    ''' <summary>
    ''' Updates the store and the cache together, so later GET calls return this value at once. The
    ''' method returns the value it was given.
    ''' </summary>
    Public Function SET_Directory_Data_ECT(ByVal new_dataDirectory As String) As String
        Dim SettingFile As New ECTGPSettings(Environment.SpecialFolder.CommonApplicationData, "ECTSharedSettings")

        SettingFile.SetSetting("Directory", "Data", New AppLevelECTSetting(new_dataDirectory))

        myECTDatadir = new_dataDirectory
        Return myECTDatadir
    End Function

    Public Function Directory_Common_ECT() As String
        ' Creation errors are swallowed, so the returned path may not exist and callers have to
        ' allow for that. The Logfiles and Workspace helpers below behave the same way.
        Dim BaseDirectory As String = GET_Directory_Data_ECT() & "\Common"

        If Not Directory.Exists(BaseDirectory) Then
            Try
                Directory.CreateDirectory(BaseDirectory)
            Catch ex As Exception
            End Try
        End If

        Return BaseDirectory
    End Function


    Public Function Directory_Log_File_ECT() As String
        Dim mycommondir As String = GET_Directory_Data_ECT() & "\Logfiles"
        If Not Directory.Exists(mycommondir) Then
            Try
                Directory.CreateDirectory(mycommondir)
            Catch ex As Exception
            End Try
        End If
        Return mycommondir
    End Function

    Public Function Directory_Workspaces_ECT() As String
        Dim mycommondir As String = GET_Directory_Data_ECT() & "\Workspace"
        If Not Directory.Exists(mycommondir) Then
            Try
                Directory.CreateDirectory(mycommondir)
            Catch ex As Exception
            End Try
        End If
        Return mycommondir
    End Function

    ''' <summary>
    ''' An empty argument returns the data-directory workspace, which is created if it is missing. A
    ''' user path is only combined with "Workspace" and no folder is created.
    ''' </summary>
    Public Function GetWorkspaceDirectory(Optional ByVal CurrentUserPath As String = "") As String
        If CurrentUserPath = "" Then
            Return Directory_Workspaces_ECT()
        Else
            'Indica la directory di lavoro corrente
            Return Path.Combine(CurrentUserPath, "Workspace")
        End If
    End Function

End Module
