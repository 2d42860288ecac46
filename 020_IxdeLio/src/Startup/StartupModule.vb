Imports Microsoft.VisualBasic.ApplicationServices
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms
Imports ECTDbClassLibrary
Imports LandaVik
Imports LandaVik.RegistryUtilityModule
Imports LandaVik.Folders
Imports GallaNor.EvneZa
Imports GallaNor
Imports IxdeLio
Imports WindowMessaging

Namespace Startup
Module StartupModule
    ''' <summary>
    ''' Order matters. The single-instance and ECServer checks run first, so a duplicate or
    ''' unconfigured start exits before settings or services are touched. The language must be set
    ''' before the menus are translated. The WM_ECTDN messages must be registered before the
    ''' messaging window is created.
    ''' </summary>
    Public Sub InitializeApplication()

        ' This is a case-sensitive substring test over the whole command line. Any argument
        ' containing "/DEBUGFILE" enables it.
        IxdeLio.extern_debugfile_parameter = System.Environment.CommandLine.Contains("/DEBUGFILE")

        '-------------- apertura del DEVICEEDITOR e gestione parametri------------------------------
        ' Gestione dell'apertura di una sola Applicazione 
        EnsureSingleInstance()

        ' Controllo della presenza del ECServer TCP/IP, altrimenti dà un messaggio di errore ed esce
        ECServer_Phantom_Existence()

        ' Lettura dei parametri della linea di comando
        ParseCommandLine()

        ' Upgrade delle settings se l'Assembly è diveso dalla versione attuale (o non esiste)
        My.Settings.Upgrade()

        IxdeLio.ApplicationLevelSettingsObj = New ECTGPSettings(Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)

        ' Codice che serve per trovare il Database Server oppure farlo partire localmente
        Dim PartiLocale As Boolean = False
        ' End terminates at once, without closing forms, when no database server is found or
        ' started.
        If ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, PartiLocale, IxdeLio.MyRemoteDatabaseManagementStartStopObj, SharedVars.MyRemotableDatabaseManagementInterfaceObj) = False Then
            End
        End If

        ' programa per il 32AGENT e se non riesce in qualche modo a trovarlo lo fa partire
        ECT32AgentLibrary.Inizializzazione32AgentRemoting(IxdeLio.MyRemote32AgentStartStopObj, SharedVars.MyRemotable32AgentInterfaceObj)

        SharedVars.JalvaNoObj = New JalvaNo

        SharedVars.ApplicationMenu = New DataSet
        SharedVars.CommonMenu = New DataSet

        IxdeLio.IndividuaLingua()
        CaricaFileMenu("IxdeLio", SharedVars.ApplicationMenu)
        CaricaFileMenu("ECTCommon", SharedVars.CommonMenu)

        ' Questo contextMenuTableAsDictionary e' stato preso dentro ECTCommon perche' non era corretto
        ' che ClassManagerEditor dovesse sapere della ContextMenu
        IxdeLio.contextMenuTableAsDictionary = MenuTableCurrentLanguageAsDictionary(SharedVars.CommonMenu, "ContextMenu", SharedVars.Extern_LinguaSel)

        IxdeLio.SetLanguagesArray()

        IxdeLio.Setta_user()

        ' messo per creare il directory del DEVICE e server per fara trovare al IxdeLioWelcomeAccess il file
        ' e se non lo trova non attiva il tasto right END+ tasto del mouse
        Crea_Directory_DEVICE()

        ' Lettura dei settaggi dell'applicazione
        LoadApplicationSettings()

        ' Registrazione dei WM_ECTDN_x specifici di IxdeLio2
        Register_WM_ECTDN_x()

        ' Attivazione del Meccanismo di Windows Messaging
        IxdeLio.mWindowMessagingClass = New IxdeLio.ClsWindowMessaging

        Dim deviceListTable As DataTable = SharedVars.JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(SharedVars.MyRemotableDatabaseManagementInterfaceObj,
                                                                                                                SharedVars.MyRemotable32AgentInterfaceObj,
                                                                                                                SharedVars.MyAlterParameter,
                                                                                                                GetWindowCaption(),
                                                                                                                True,
                                                                                                                True,
                                                                                                                True)

    End Sub


    Private Sub ECServer_Phantom_Existence()
        Dim open_Param As String
        ' applicazione dell'estenzione
        open_Param = GetEcuComServerRegistryValue("Class")
        ' An empty registry class means ECServer is not installed. The process exits with code 25.
        If open_Param = "" Then
            MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
            Environment.Exit(IxdeLioExitCode.UnableToFindECUCOmmServer)
        End If
    End Sub

    Public Sub LoadApplicationSettings()

        Try
            SharedVars.extern_Selected_Language = GetECTClientSettingRegistryValue(False, "Default Language", 0)
        Catch
            SharedVars.extern_Selected_Language = 0
        End Try


        'MODIFICA PER IMPLEMENTARE LA LINGUA Della versione corrente
        SharedVars.Extern_LinguaSel = ("L") & Trim(Str(SharedVars.extern_Selected_Language))

        ' This setting is removed on every start.
        IxdeLio.ApplicationLevelSettingsObj.DeleteSetting("ShowOnlyMyLanguage")


        'lettura del INCACompatibility per capire la compatibilità con INCA nel settaggio delle descrizioni di Variable VerFile NomeVariableList etc..
        SharedVars.extern_INCACompatibilityFlag = (IxdeLio.ApplicationLevelSettingsObj.GetGeneralSetting("INCACompatibility", False.ToString).settingValue = True.ToString)

        ' Lettura del XMLBeautyMirrorEnable per ritardare di un painting round la XMLBeauty atrimenti va in errore per ora

        Try
            ' A missing value is created as 1, which means enabled. Otherwise only 1 enables it. A
            ' read error also rewrites it as 1.
            Dim Value As Object = GetECTClientSettingRegistryValue(False, "XMLBeautyMirrorEnable", Nothing)
            If (Value Is Nothing) Then
                SetECTClientSettingRegistryValue("XMLBeautyMirrorEnable", 1)
                SharedVars.extern_XMLBeautyMirrorEnable = True
            Else
                SharedVars.extern_XMLBeautyMirrorEnable = CInt(Value) = 1
            End If

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrintError(ex.Message)
            'Il campo non esiste e quindi lo aggiunge
            SetECTClientSettingRegistryValue("XMLBeautyMirrorEnable", 1)
            SharedVars.extern_XMLBeautyMirrorEnable = True
        End Try

        SharedVars.extern_CheckELFDateEnable = (IxdeLio.ApplicationLevelSettingsObj.GetGeneralSetting("CheckELFDate", False.ToString).settingValue = True.ToString)
    End Sub


    Public Function GetDeviceSettingsPath() As String
        Return Folders.Directory_Common_ECT() & "\DeviceSettings.XML"
    End Function

    Public Function ChannelNavigationBarStrFilename() As String
        Return Folders.Directory_Common_ECT() & "\ChannelNavigationBarSettings.XML"
    End Function

    Private Sub Crea_Directory_DEVICE()
        If Directory.Exists(Folders.GET_Directory_Data_ECT("") & "\DEVICE\") = False Then
            Try
                Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") & "\DEVICE\")
            Catch
                CommonModuleAC.SuperDebugPrint("catch")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Scans every argument, including the executable path at index 0. The value after /EDIT or
    ''' /EXPORT1252 sets the matching index, and a switch with no following value is ignored. The
    ''' returned index is the last one parsed. If it is -1 (no switch, an unparsable value, or a
    ''' literal -1), the process exits with code 21. For example, "/EDIT 3" loads device 3 and
    ''' returns 3.
    ''' </summary>
    Public Function ParseCommandLine() As Int32
        Dim index As Int32 = -1
        Dim args() As String = System.Environment.GetCommandLineArgs()
        For i As Int32 = 0 To args.Length - 1

            ' Check the parameters 
            Select Case Trim(args(i).ToUpper())
                Case "/EDIT", "-EDIT"
                    ' Codice per trovare l'indice del Device
                    If i < args.Length - 1 Then
                        ' Consumes the value so it is not read again as a switch.
                        i = i + 1
                        Dim arg As String = args(i)
                        If Int32.TryParse(arg, index) = False Then
                            index = -1
                        Else
                            extern_shared_DeviceIndex_To_Load = index
                        End If
                    End If

                Case "/EXPORT1252", "-EXPORT1252"
                    ' Codice per trovare l'indice del Device
                    If i < args.Length - 1 Then
                        i = i + 1
                        Dim arg As String = args(i)
                        If Int32.TryParse(arg, index) = False Then
                            index = -1
                        Else
                            extern_shared_DeviceIndex_To_Export1252 = index
                        End If
                    End If

                Case Else

            End Select
        Next
        If index = -1 Then
            ' Errore in Input
            Environment.Exit(IxdeLioExitCode.WrongDeviceIndex) ' Errore in input da parametri
        End If

        Return index
    End Function

    ' check if another Instance of the application is running ( only the .exe )
    Public Sub EnsureSingleInstance()
        Dim executablename As String
        ' Instances are matched by executable name without its extension, so a same-named exe from
        ' another folder also counts.
        executablename = Process.GetCurrentProcess.MainModule.ModuleName
        Dim applicationName As String = Path.GetFileNameWithoutExtension(executablename)

        ' Verifica la presenza di un altro Processo identico
        If Process.GetProcessesByName(applicationName).Length > 1 Then
            ' E' già in esecuzione un'altra istanza del processo.
            Environment.Exit(DeviceEditorHost.EditorStartup.ApplicationAlreadyExistCode)
        End If
    End Sub

End Module
End Namespace
