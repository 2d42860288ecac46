' Manages user profiles for the main menu. Each profile is a folder NAME.USR under the data
' directory's USER folder, holding NAME.PDBX. The dialog helpers return a chosen archive path.
' ImportProfile copies a profile into USER. LoadCurrentUser and SelectProfile set
' MainMenuStartup.ActiveProfileName, mirror it to the profilefunctions menu text and the UserName
' registry value, then call TouchProfile. A module-level DataSet keeps a Profile table of Name,
' Description and LastUsedDate, saved to User\mru.PRLX; InitializeProfileTable must run before the
' MRU methods, which all read that DataSet. Option Compare Text makes every String = and <> in
' this module ignore case.
Option Compare Text

Namespace UserProfiles
Module ProfileManagement
    Public ProfileVersion As Integer
    ''' <summary>
    ''' Holds the MRU Profile table. It stays Nothing until InitializeProfileTable assigns it, and
    ''' every MRU read and write below goes through it.
    ''' </summary>
    Private dataSetProfile As DataSet = Nothing


    ''' <summary>
    ''' Shows the shared OpenFileDialog2 and returns the trimmed chosen path. It returns an empty
    ''' string on cancel, which the callers treat as "do nothing".
    ''' </summary>
    Public Function ShowOpenProfileDialog() As String
        Dim szDirName As String = ""

        Dim titDit As String = TelvaVik.MenuItemHelper.GetOpenFileMenuItem("OPEN_USR_TITLE", "STANDARD_OPEN")
        Dim dev As ECTDbClassLibrary.JalvaNo = EcuMainMenuApp.MainMenuStartup.DevicesXmlStore
        Dim rdms As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = EcuMainMenuApp.MainMenuStartup.DeviceManagementService
        Dim tyDevice As LandaVik.LorneNex.AlterDeviceEnum = EcuMainMenuApp.MainMenuStartup.AlterDeviceMode
        Dim NetworkID As String = EcuMainMenuApp.MainMenuStartup.ActiveProfileName
        Dim section As String = "Profile"
        Dim variable As String = "Path"
        Dim FoundCurrentDir As Boolean = False
        ' Reads the Profile section's Path setting for the active profile. An empty result leaves
        ' InitialDirectory at whatever the shared dialog already had.
        Dim CurrentDir As String = dev.Carica_SingoloSettaggio(rdms, tyDevice, NetworkID, section, variable, FoundCurrentDir)
        If CurrentDir <> "" Then
            MainMenuForm.OpenFileDialog2.InitialDirectory = CurrentDir
        End If

        ' The dialog object is reused across calls, so FileName is cleared to stop the previous
        ' choice being offered again.
        MainMenuForm.OpenFileDialog2.FileName = ""
        MainMenuForm.OpenFileDialog2.Title = titDit
        ' Replace strips the dot, so DefaultExt becomes XIP and a typed name without an extension
        ' gets .XIP.
        MainMenuForm.OpenFileDialog2.DefaultExt = Replace(".XIP", ".", "", 1, -1, CompareMethod.Text)
        ' Offers three entries. FilterIndex starts at 1, so XIP files are the ones shown first.
        MainMenuForm.OpenFileDialog2.Filter = "Compressed XIP files (*.XIP)|*.XIP|Password protected ZIP files (*.ZIP)|*.ZIP|Profile files (*.PDBX)|*.PDBX"
        ' Puts the process's current directory back after the dialog closes, so browsing does not
        ' change how relative paths resolve elsewhere.
        MainMenuForm.OpenFileDialog2.RestoreDirectory = True

        If MainMenuForm.OpenFileDialog2.ShowDialog(MainMenuForm) = DialogResult.OK Then
            szDirName = Trim(MainMenuForm.OpenFileDialog2.FileName)
        End If
        Return szDirName
    End Function

    ''' <summary>
    ''' Save counterpart of ShowOpenProfileDialog. It uses the same Profile/Path start folder but
    ''' offers only XIP and asks before overwriting. It returns "" on cancel.
    ''' </summary>
    Public Function ShowSaveProfileDialog() As String
        Dim szDirName As String = ""

        Dim titDit As String

        titDit = TelvaVik.MenuItemHelper.GetOpenFileMenuItem("SAVE_USR_TITLE", "STANDARD_SAVE")
        Dim dev As ECTDbClassLibrary.JalvaNo = EcuMainMenuApp.MainMenuStartup.DevicesXmlStore
        Dim rdms As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = EcuMainMenuApp.MainMenuStartup.DeviceManagementService
        Dim tyDevice As LandaVik.LorneNex.AlterDeviceEnum = EcuMainMenuApp.MainMenuStartup.AlterDeviceMode
        Dim NetworkID As String = EcuMainMenuApp.MainMenuStartup.ActiveProfileName
        Dim section As String = "Profile"
        Dim variable As String = "Path"
        Dim FoundCurrentDir As Boolean = False
        Dim CurrentDir As String = dev.Carica_SingoloSettaggio(rdms, tyDevice, NetworkID, section, variable, FoundCurrentDir)
        If CurrentDir <> "" Then
            MainMenuForm.SaveFileDialog2.InitialDirectory = CurrentDir
        End If

        MainMenuForm.SaveFileDialog2.FileName = ""
        MainMenuForm.SaveFileDialog2.Title = titDit
        MainMenuForm.SaveFileDialog2.DefaultExt = Replace(".XIP", ".", "", 1, -1, CompareMethod.Text)
        ' Builds the single filter entry "Compressed file XIP (*.XIP)|*.XIP".
        MainMenuForm.SaveFileDialog2.Filter = "Compressed file " & Replace(".XIP", ".", "", 1, -1, CompareMethod.Text) & " (*.XIP)|*.XIP"

        MainMenuForm.SaveFileDialog2.RestoreDirectory = True
        MainMenuForm.SaveFileDialog2.OverwritePrompt = True

        If MainMenuForm.SaveFileDialog2.ShowDialog(MainMenuForm) = DialogResult.OK Then
            szDirName = Trim(MainMenuForm.SaveFileDialog2.FileName)
        End If
        Return szDirName
    End Function

    ''' <summary>
    ''' Copies a profile file into a new NAME.USR folder under the data directory's USER folder,
    ''' where NAME is the file's base name. The file becomes NAME.PDBX there, and the file's whole
    ''' source folder is then copied alongside it.
    ''' </summary>
    Public Sub ImportProfile(tmpPath As String)
        Dim destFolder As String = ""
        Dim FileName As String = ""
        Dim Answer As MsgBoxResult
        Dim dir As String = ""
        Dim name As String = ""
        Dim ext As String = ""
        Dim copiedFName As String = ""

        Try
            FileName = tmpPath
            ' An empty path comes from a cancelled dialog and is ignored.
            If FileName = "" Then
                Return
            End If

            ' Split_FileName_Into_Parts fills dir, name and ext from the full path. Only dir and
            ' name are used below.
            LandaVik.FileModule.Split_FileName_Into_Parts(FileName, dir, name, ext)
            destFolder = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & name & ".USR"

            Dim copied As Boolean
            ' An existing profile folder is never merged into: the user gets a message box and
            ' nothing is copied.
            If System.IO.Directory.Exists(destFolder) = True Then
                Answer = IxneLor.FormAndControlModule.Gestione_MsgBox(MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 16, New String() {})
                Return
            Else
                ' The folder is created first so that both the PDBX copy and CopyProfileFolder
                ' have a target.
                System.IO.Directory.CreateDirectory(destFolder)
                copiedFName = destFolder & "\" & name & ".PDBX"
                ' copio anche il file di profilo
                My.Computer.FileSystem.CopyFile(tmpPath, copiedFName, True)
                ' CopyProfileFolder also brings over the rest of the source folder and renames a
                ' PDBX named after the source to the destination's name.
                copied = CopyProfileFolder(dir, destFolder)
            End If

        Catch ex As Exception
            ' Any failure is only written to the debug output. Whatever was already created or
            ' copied stays on disk.
            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Copies strsource into strdestination with LandaVik.FileModule.CopyDirectory. If a PDBX named
    ''' after the source's name part arrived, it is renamed after the destination's name part so the
    ''' database matches its new folder. Returns True on success, or False after logging an
    ''' exception.
    ''' </summary>
    Public Function CopyProfileFolder(strsource As String, strdestination As String) As Boolean
        Dim sourceDir As String = ""
        Dim sourceName As String = ""
        Dim destName As String = ""
        Dim sourceExt As String = ""

        Try
            LandaVik.FileModule.Split_FileName_Into_Parts(strsource, sourceDir, sourceName, sourceExt)
            ' The second split reuses sourceDir and sourceExt as scratch variables; only destName
            ' is taken from it.
            LandaVik.FileModule.Split_FileName_Into_Parts(strdestination, sourceDir, destName, sourceExt)

            LandaVik.FileModule.CopyDirectory(strsource, strdestination, False)
            If System.IO.File.Exists(strdestination & "\" & sourceName & ".PDBX") Then
                ' This is the Visual Basic FileSystem.Rename, which here renames the file inside
                ' the same folder.
                Rename(strdestination & "\" & sourceName & ".PDBX", strdestination & "\" & destName & ".PDBX")
            End If
            Return True

        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            Return False
        End Try

    End Function

#Region " handle ELVENO_CALIBRATION_EDITOR profile files with no profile data (*.WDB, *.WDBX, *.CDB, *.CDBX, ...) "
    ''' <summary>
    ''' Walks tmpPath and all its subfolders, adding to DestList the files that belong to a profile.
    ''' Which files qualify depends on the extension of the folder being scanned: PDBX in .USR
    ''' folders, WDB/WDBX/JPEG in .WIN folders, and CDB/WDBX/JPEG in .CWD folders. Each PDBX match
    ''' also rebuilds a settings database for the active profile from a template and lists it too. A
    ''' missing tmpPath adds nothing.
    ''' </summary>
    Public Sub CollectProfileFiles(tmpPath As String, ByRef DestList As List(Of String), ByRef lColecFailed As Boolean)
        Dim TargetDirectory As New System.IO.DirectoryInfo(tmpPath)

        If TargetDirectory.Exists Then
            Dim FN As String = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(tmpPath)
            ' fileExt is the extension of the folder itself, for example .USR for a folder ending
            ' in .USR. Each recursive call recomputes it for its own folder.
            Dim fileExt As String = "." & LandaVik.FileModule.GetExtension(tmpPath)

            Dim dFiles() As System.IO.FileInfo
            dFiles = TargetDirectory.GetFiles
            Dim dFile As System.IO.FileInfo
            For Each dFile In dFiles
                Dim fileName As String = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(dFile.Name)
                Dim fileExt2 As String = "." & LandaVik.FileModule.GetExtension(dFile.Name)
                ' ELVENO_CALIBRATION_EDITOR profile file type
                If fileExt = ".USR" And fileExt2 = ".PDBX" Then
                    ' Under Option Compare Text these tests ignore case, so a .pdbx file matches
                    ' too.
                    DestList.Add(tmpPath & "\" & dFile.Name)
                    ' The target depends only on ActiveProfileName, so every PDBX match anywhere
                    ' in the walk writes to and lists this same file.
                    Dim destProfName As String = LandaVik.ProfileModule.GetNameProfileDatabase_VecchioFormatoPDB(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                    ' The template is copied over the target with overwrite on. A failed copy is
                    ' swallowed, and the existence check below decides whether to go on.
                    If System.IO.File.Exists(LandaVik.ProfileModule.GetPDBProfileSettingsTemplateDatabaseName()) Then

                        Try
                            ' spero venga restituita l'eccezione se non esiste il file
                            My.Computer.FileSystem.CopyFile(LandaVik.ProfileModule.GetPDBProfileSettingsTemplateDatabaseName(), destProfName, True)
                        Catch
                        End Try
                    End If
                    ' If neither the copy nor an earlier file produced the database, it is neither
                    ' filled nor listed.
                    If System.IO.File.Exists(destProfName) Then
                        ' GetAllProfileSettings returns the active profile's settings as rows with
                        ' Section, Variable and Value, as read in the loop below.
                        Dim asp3 As System.Data.DataTable = EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.GetAllProfileSettings(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                        Dim iELVENO_DB2 As New LorneDor.EFITBaseNET
                        Dim flagReadOnlyFileReset As Boolean = False
                        ' Settings are written only if ELVENODbOpen returns True. The file is
                        ' listed either way once it exists.
                        If LorneDor.ELVENODbModule.ELVENODbOpen(iELVENO_DB2, destProfName, flagReadOnlyFileReset, "", False, False) = True Then

                            Dim idx As Integer
                            Dim FlagZeroclearContent As Boolean

                            ' Makes Settings the table that the following record calls address.
                            iELVENO_DB2.ELVENODtbSetActiveTable("Settings", idx, FlagZeroclearContent)

                            Dim ASP3row As DataRow
                            For Each ASP3row In asp3.Rows
                                ' Each source row appends one record and sets its three fields.
                                ' Convert.ToString turns a DBNull into an empty string.
                                iELVENO_DB2.ELVENODtbTableAddRecord(0)
                                iELVENO_DB2.ELVENODtbTableRecordSet("Section") = System.Convert.ToString(ASP3row("Section"))
                                iELVENO_DB2.ELVENODtbTableRecordSet("Variable") = System.Convert.ToString(ASP3row("Variable"))
                                iELVENO_DB2.ELVENODtbTableRecordSet("Value") = System.Convert.ToString(ASP3row("Value"))
                            Next

                            ' ELVENODtbSave persists the added records before the handle is
                            ' disposed.
                            iELVENO_DB2.ELVENODtbSave()
                            iELVENO_DB2.Dispose()
                        End If


                        DestList.Add(destProfName)
                    End If
                    ' ELVENO_ONESCREEN_DISPLAY_SW render image data
                ElseIf fileExt = ".WIN" And (fileExt2 = ".WDB" Or fileExt2 = ".WDBX" Or fileExt2.ToUpper = ".JPEG") Then
                    DestList.Add(tmpPath & "\" & dFile.Name)
                    ' ELVENO_VTI MERGE_DOC render image data
                ElseIf fileExt = ".CWD" And (fileExt2 = ".CDB" Or fileExt2 = ".WDBX" Or fileExt2.ToUpper = ".JPEG") Then
                    DestList.Add(tmpPath & "\" & dFile.Name)
                End If
            Next

            Dim subDirectory As System.IO.DirectoryInfo
            ' The same list is passed down, so matches from every depth collect in one DestList: a
            ' folder's own files first, then its subfolders'.
            For Each subDirectory In TargetDirectory.GetDirectories()
                CollectProfileFiles(subDirectory.FullName, DestList, lColecFailed)
            Next
        Else
        End If

    End Sub


    ''' <summary>
    ''' Recursively appends the full path of every .XML file under tmpPath to DestList. Existing
    ''' entries are kept ahead of the new ones. The caller must pass an allocated array, because
    ''' UBound throws on Nothing; an empty array (upper bound -1) starts filling at index 0.
    ''' </summary>
    Public Sub CollectXmlFiles(tmpPath As String, ByRef DestList() As String)
        ' Cuts one trailing backslash so that paths built below get a single separator. For
        ' example, C:\data\ becomes C:\data, and a file becomes C:\data\a.xml.
        If tmpPath.EndsWith("\") Then
            tmpPath = Left(tmpPath, Len(tmpPath) - 1)
        End If
        Dim TargetDirectory As New System.IO.DirectoryInfo(tmpPath)

        If TargetDirectory.Exists Then
            Dim dFiles() As System.IO.FileInfo
            dFiles = TargetDirectory.GetFiles
            Dim dFile As System.IO.FileInfo
            For Each dFile In dFiles
                Dim fileName As String = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(dFile.Name)
                Dim fileext As String = "." & LandaVik.FileModule.GetExtension(dFile.Name)

                If fileext = ".XML" Then
                    ' Grows the array by one slot per match. With UBound 2 it grows to 4 elements
                    ' and the path lands at index 3.
                    ReDim Preserve DestList(UBound(DestList) + 1)
                    DestList(UBound(DestList)) = tmpPath & "\" & dFile.Name
                End If

            Next

            Dim subDirectory As System.IO.DirectoryInfo
            For Each subDirectory In TargetDirectory.GetDirectories()
                CollectXmlFiles(subDirectory.FullName, DestList)
            Next
        Else
        End If

    End Sub

    ''' <summary>
    ''' Upper-cases and trims, so " shop " becomes "SHOP".
    ''' </summary>
    Public Function NormalizeName(s As String) As String
        NormalizeName = Trim(UCase(s))
    End Function
#End Region

    ''' <summary>
    ''' Makes profileName the active profile if DevicesXmlStore reports that its folder exists;
    ''' otherwise it returns False and changes nothing. CorreggiUserName is called on
    ''' ActiveProfileName before the health check, the menu text, the registry and TouchProfile read
    ''' it again, so all of them get the same final value.
    ''' </summary>
    Public Function SelectProfile(profileName As String) As Boolean
        If Not EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.ProfileFolderExists(profileName) Then
            Return False
        End If


        EcuMainMenuApp.MainMenuStartup.ActiveProfileName = profileName
        GallaNor.CommonModuleAC.CorreggiUserName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)
        EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.CheckProfileDatabaseFileHealth(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

        ' sul menu di lavoro aggiorno il nome utente
        MainMenuForm.profilefunctions.Text = EcuMainMenuApp.MainMenuStartup.ActiveProfileName

        LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", EcuMainMenuApp.MainMenuStartup.ActiveProfileName)
        ' Stamps the current time into the MRU table and mru.PRLX, so this profile sorts first in
        ' GetRecentProfiles.
        TouchProfile(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

        Return True
    End Function
    ''' <summary>
    ''' Removes every ToolsMenuItem drop-down entry after the first two by deleting index 2
    ''' repeatedly. Five items become two; with two or fewer, nothing changes.
    ''' </summary>
    Public Sub ClearRecentProfileMenu()
        'riordino il menu delle directory recenti
        While EcuMainMenuApp.MainMenuStartup.ToolsMenuItem.DropDownItems.Count > 2
            EcuMainMenuApp.MainMenuStartup.ToolsMenuItem.DropDownItems.RemoveAt(2)
        End While

    End Sub

    ''' <summary>
    ''' Chooses the startup profile. It takes the registry UserName if its NAME.USR folder exists.
    ''' If there is no USER folder or no .USR folder at all, it uses DEFAULT and creates that
    ''' folder. Otherwise it takes the newest MRU profile, falling back to DEFAULT if that folder is
    ''' gone. Every branch then activates the name, updates the menu, the registry and the MRU, and
    ''' ensures its PDBX. ApplyMenuSettings runs at the end. The MRU branch needs
    ''' InitializeProfileTable to have run.
    ''' </summary>
    Public Sub LoadCurrentUser()
        'verifico se è stato definito uno correttamente
        Dim dirname As String

        Try
            ' The registry read defaults to DEFAULT. If the read throws, DEFAULT is also written
            ' back to the registry.
            dirname = CStr(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "UserName", "DEFAULT"))
        Catch
            dirname = "DEFAULT"
            LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", dirname)
        End Try
        ' An empty stored name would point at USER\.USR, so it is mapped to DEFAULT.
        If dirname = "" Then
            dirname = "DEFAULT"
        End If

        ' For example, name SHOP gives <data>\USER\SHOP.USR.
        Dim directoryComplete As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & dirname & ".USR"

        If System.IO.Directory.Exists(directoryComplete) = True Then
            EcuMainMenuApp.MainMenuStartup.ActiveProfileName = dirname
            ' The registry is rewritten only when CorreggiUserName returns True.
            If GallaNor.CommonModuleAC.CorreggiUserName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName) Then
                LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", EcuMainMenuApp.MainMenuStartup.ActiveProfileName)
            End If

            ' sul menu di lavoro aggiorno il nome utente
            MainMenuForm.profilefunctions.Text = EcuMainMenuApp.MainMenuStartup.ActiveProfileName

            ' aggiorno il profilo nella lista dei recenti ecc.
            TouchProfile(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

            EnsureProfileDatabase()
        Else
            ' With no USER folder at all, it creates USER and an empty DEFAULT.USR, then activates
            ' DEFAULT.
            If System.IO.Directory.Exists(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\") = False Then

                System.IO.Directory.CreateDirectory(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\")
                System.IO.Directory.CreateDirectory(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & "DEFAULT" & ".USR")
                EcuMainMenuApp.MainMenuStartup.ActiveProfileName = "DEFAULT"
                GallaNor.CommonModuleAC.CorreggiUserName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                ' sul menu di lavoro aggiorno il nome utente
                MainMenuForm.profilefunctions.Text = EcuMainMenuApp.MainMenuStartup.ActiveProfileName
                LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                ' aggiorno il profilo nella lista dei recenti ecc.
                TouchProfile(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                EnsureProfileDatabase()
            Else
                ' se nella dir progetti ce ne sono guardo se sono corretti e integri 
                Dim totali As String() = System.IO.Directory.GetDirectories(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\", "*" & ".USR")
                If totali.Length = 0 Then

                    If System.IO.Directory.Exists(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & "DEFAULT" & ".USR") = False Then
                        System.IO.Directory.CreateDirectory(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & "DEFAULT" & ".USR")
                    End If

                    EcuMainMenuApp.MainMenuStartup.ActiveProfileName = "DEFAULT"
                    GallaNor.CommonModuleAC.CorreggiUserName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                    ' sul menu di lavoro aggiorno il nome utente
                    MainMenuForm.profilefunctions.Text = EcuMainMenuApp.MainMenuStartup.ActiveProfileName
                    LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                    ' aggiorno il profilo nella lista dei recenti ecc.
                    TouchProfile(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                    EnsureProfileDatabase()
                Else
                    ' prendo l'ultimo che è uno solo 
                    Dim dataDir As LandaVik.ProfileModule.Profiledata()
                    ' GetRecentProfiles(1) returns one element even when the MRU table is empty;
                    ' that element then carries no name, and the folder test below decides.
                    dataDir = GetRecentProfiles(1)
                    If dataDir.Length > 0 Then
                        dirname = dataDir(0).nameP
                    Else
                        dirname = "DEFAULT"
                    End If

                    directoryComplete = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & dirname & ".USR"
                    ' If the chosen name has no folder (it was removed, or the name is empty),
                    ' DEFAULT is used and its folder is created if needed.
                    If System.IO.Directory.Exists(directoryComplete) = False Then

                        dirname = "DEFAULT"
                        directoryComplete = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & dirname & ".USR"
                        If System.IO.Directory.Exists(directoryComplete) = False Then
                            System.IO.Directory.CreateDirectory(directoryComplete)
                        End If

                    End If

                    EcuMainMenuApp.MainMenuStartup.ActiveProfileName = dirname
                    GallaNor.CommonModuleAC.CorreggiUserName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                    ' sul menu di lavoro aggiorno il nome utente
                    MainMenuForm.profilefunctions.Text = EcuMainMenuApp.MainMenuStartup.ActiveProfileName
                    LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                    ' aggiorno il profilo nella lista dei recenti ecc.
                    TouchProfile(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

                    EnsureProfileDatabase()


                End If
            End If
        End If

        'aggiorno la dir corrente nel main menu
        MenuStartup.MenuHelper.ApplyMenuSettings()

    End Sub

    ' funzione che azzera o crea il database PDBX del profilo corrente
    Public Sub EnsureProfileDatabase()
        ' The path is <data>\USER\NAME.USR\NAME.PDBX for the active profile. Trimming and
        ' upper-casing the whole path means a database created here gets an upper-case file name.
        Dim tmpFile As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & EcuMainMenuApp.MainMenuStartup.ActiveProfileName & ".USR\" & EcuMainMenuApp.MainMenuStartup.ActiveProfileName & ".PDBX"
        tmpFile = Trim(UCase(tmpFile))
        If System.IO.File.Exists(tmpFile) Then
            ' A zero-length file counts as missing and is deleted so the template copy below
            ' replaces it. A failed delete is only logged.
            If FileLen(tmpFile) = 0 Then
                Try
                    System.IO.File.Delete(tmpFile)
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                End Try
            End If
        End If
        ' Existence is tested again after the health check, so whatever
        ' CheckProfileDatabaseFileHealth leaves decides whether the template is copied.
        If System.IO.File.Exists(tmpFile) Then
            ' il file c'è, controllo se va ricreato
            EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.CheckProfileDatabaseFileHealth(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, EcuMainMenuApp.MainMenuStartup.ActiveProfileName)
        End If
        If System.IO.File.Exists(tmpFile) = False Then
            ' The database is created by copying the XML settings template. Without a template,
            ' nothing is created and the sub returns.
            If System.IO.File.Exists(LandaVik.ProfileModule.GetXMLProfileSettingsTemplateDatabaseName()) Then
                Try
                    ' spero venga restituita l'eccezione se non esiste il file
                    My.Computer.FileSystem.CopyFile(LandaVik.ProfileModule.GetXMLProfileSettingsTemplateDatabaseName(), tmpFile, True)
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                End Try
            Else
                Return
            End If
        End If

    End Sub

    'funzioni proprie dell'mru
    ' File di mru contenente informazioni su Nome Descrizione Data path file sorgente e data path file destinazione
    Public Structure ProfileInfo
        ''' <summary>
        ''' One MRU record passed between the table and callers. IsMissing True means
        ''' FindProfileRecord found no row, and Description and LastUsedTime then stay "" and 0.
        ''' </summary>
        Dim Description As String
        ''' <summary>
        ''' LastUsedTime is a UTC file time (100-ns ticks since 1601), written by TouchProfile and
        ''' RemoveStaleProfiles and turned back into a DateTime by GetRecentProfiles.
        ''' </summary>
        Dim LastUsedTime As Long
        Dim IsMissing As Boolean
    End Structure

#Region "metodi di gestione dataset database mruPRLX"
    '*******************************************************************************************************
    'Name: Sub InitializeProfileTable()
    'Reason:
    ' vedo se esiste il file dati temporaneo altrimenti lo copio da quello finale, se quello è presente 
    ' lo carico. 
    'Inputs: nessuno
    'outputs: nessuno
    'Categoria funzioni: W_PR load resources
    '*******************************************************************************************************
    Public Sub InitializeProfileTable() 'Categoria funzioni: W_PR load resources
        ' Loads the MRU table from User\mru.PRLX, seeding that file from User\User.IDBX when it is
        ' absent. If the read fails, the file is deleted and a new empty table is built and
        ' written. Once this returns normally, dataSetProfile holds a DataSet.
        Dim dataFolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        Dim finalIDBXfull As String = System.IO.Path.Combine(dataFolder, "User", "User.IDBX")
        Dim tempIDBXfull As String = System.IO.Path.Combine(dataFolder, "User", "mru.PRLX")
        ' Copy if not exist
        If Not System.IO.File.Exists(tempIDBXfull) Then
            ' Seeding is best effort. A copy error is ignored, and the still-missing file leads to
            ' a fresh table below.
            Try
                If System.IO.File.Exists(finalIDBXfull) Then
                    System.IO.File.Copy(finalIDBXfull, tempIDBXfull)
                End If
            Catch ex As Exception
            End Try
        End If

        If System.IO.File.Exists(tempIDBXfull) Then
            Try
                dataSetProfile = New DataSet 'commento questo sotto provo a non copiarlo se esiste gia

                Dim flagReadOnlyFileReset As Boolean = False
                Dim flagOneByOneMode As Boolean = False
                Dim flagZeroClearContent As Boolean = False

                ' The read goes through MyRead_GENERAL_MACRO with IDBX_PROFILE_DBT. A False result
                ' or any exception deletes mru.PRLX so the next block rebuilds it.
                If EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.MyRead_GENERAL_MACRO(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, LandaVik.LorneNex.DatabaseTypeEnum.IDBX_PROFILE_DBT, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, dataSetProfile, tempIDBXfull, flagReadOnlyFileReset, flagOneByOneMode, flagZeroClearContent) = True Then

                Else
                    System.IO.File.Delete(tempIDBXfull)
                End If

            Catch
                System.IO.File.Delete(tempIDBXfull)
            End Try
        End If

        ' Reached both when no file ever existed and when a failed read has just deleted it.
        If Not System.IO.File.Exists(tempIDBXfull) Then
            ' costruisco Dataset e table
            dataSetProfile = New DataSet
            Dim dataTableProfile As New DataTable
            dataTableProfile.TableName = "Profile"

            ' Build the DataSet.
            dataSetProfile.DataSetName = "ProfileDataSet"
            ' Add three DataColumn objects to the table.
            dataTableProfile.Columns.Add(New DataColumn("Name", Type.GetType("System.String")))
            dataTableProfile.Columns.Add(New DataColumn("Description", Type.GetType("System.String")))
            ' Int64 holds the UTC file times produced by Now.ToFileTimeUtc.
            dataTableProfile.Columns.Add(New DataColumn("LastUsedDate", Type.GetType("System.Int64")))

            ' Add the table to the DataSet.
            dataSetProfile.Tables.Clear()
            dataSetProfile.Tables.Add(dataTableProfile)

            Dim filedir As String = System.IO.Path.GetDirectoryName(tempIDBXfull)
            ' Creates the User folder if needed so the write below has a target.
            If System.IO.Directory.Exists(filedir) = False Then
                System.IO.Directory.CreateDirectory(filedir)
            End If
            EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.MyWrite_GENERAL_MACRO(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, dataSetProfile, LandaVik.LorneNex.DatabaseTypeEnum.IDBX_PROFILE_DBT, tempIDBXfull, False)
        End If

    End Sub

    ' esporta il DataTable contenente le info sulle MRU File
    Public Function GetProfileTable() As DataTable 'Categoria funzioni: DB
        ' Returns the live table, so edits made by callers are what the next save writes. It
        ' throws if InitializeProfileTable has not run.
        Return dataSetProfile.Tables("Profile")
    End Function


    ' Restituisce le info mru dell'oggetto ricercato (return true se esiste)
    Public Function FindProfileRecord(ByVal strName As String) As ProfileInfo  'Categoria funzioni: DB
        Dim riturn As New ProfileInfo
        Dim selectedRow() As DataRow
        riturn.LastUsedTime = 0
        riturn.Description = ""
        ' Single quotes are doubled for the Select expression, so SHOP'S becomes Name = 'SHOP''S'.
        ' Only the first matching row is used.
        selectedRow = dataSetProfile.Tables("Profile").Select("Name = '" & Replace(strName, "'", "''") & "'")

        If selectedRow.Length > 0 Then
            riturn.Description = CType(selectedRow(0)("Description"), String)
            ' CType throws if the row holds DBNull here. SaveProfileRecord removes such rows
            ' before it saves.
            riturn.LastUsedTime = CType(selectedRow(0)("LastUsedDate"), Long)
            riturn.IsMissing = False
        Else
            riturn.IsMissing = True
        End If

        Return riturn
    End Function

    ' Scrive le info mru dell'oggetto ricercato
    Public Sub SaveProfileRecord(strName As String, mru As ProfileInfo) 'Categoria funzioni: DB
        ' Updates the first row named strName or appends a new one. It then drops every row with a
        ' DBNull in any column and rewrites mru.PRLX. The Select is outside the Try, so a missing
        ' table throws to the caller, while cleanup and write errors are swallowed.
        Dim idbxfile As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        Dim tempIDBXfull As String = System.IO.Path.Combine(idbxfile, "User", "mru.PRLX")


        Dim selectedRow() As DataRow
        selectedRow = dataSetProfile.Tables("Profile").Select("Name = '" & Replace(strName, "'", "''") & "'")

        If selectedRow.Length > 0 Then
            selectedRow(0)("Description") = mru.Description
            selectedRow(0)("LastUsedDate") = mru.LastUsedTime

        ElseIf selectedRow.Length = 0 Then

            Dim newRow As DataRow
            newRow = dataSetProfile.Tables("Profile").NewRow
            newRow("Name") = strName
            newRow("Description") = mru.Description
            newRow("LastUsedDate") = mru.LastUsedTime
            dataSetProfile.Tables("Profile").Rows.Add(newRow)


        End If


        Try
            Dim totalRow As Integer
            Dim i As Integer

            Try
                totalRow = dataSetProfile.Tables("Profile").Rows.Count - 1
                ' Walking from the last index down keeps the remaining indices valid while rows
                ' are removed. With 3 rows, removing index 2 leaves 0 and 1 in place.
                For i = totalRow To 0 Step -1
                    ' Or evaluates all three tests; a DBNull in any column removes the row.
                    If dataSetProfile.Tables("Profile").Rows(i)("Name") Is System.DBNull.Value Or dataSetProfile.Tables("Profile").Rows(i)("Description") Is System.DBNull.Value Or dataSetProfile.Tables("Profile").Rows(i)("LastUsedDate") Is System.DBNull.Value Then

                        dataSetProfile.Tables("Profile").Rows.Remove(dataSetProfile.Tables("Profile").Rows(i))
                    End If
                Next
            Catch ex As Exception
            End Try


            EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.MyWrite_GENERAL_MACRO(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, dataSetProfile, LandaVik.LorneNex.DatabaseTypeEnum.IDBX_PROFILE_DBT, tempIDBXfull, False)
        Catch ex As Exception
            Dim msg As String = ex.Message
        End Try
    End Sub

    ' Cancella le info mru dei profili indicati
    Public Sub DeleteProfiles(strNameList As List(Of String)) 'Categoria funzioni: DB
        ' For each name, deletes the first matching row, then writes the table once at the end. An
        ' error on one name is swallowed and the loop carries on with the rest.
        For Each strName As String In strNameList
            Try
                Dim selectedRow() As DataRow
                selectedRow = dataSetProfile.Tables("Profile").Select("Name = '" & TorriRix.Data.EscapeLikeValue(strName) & "'")

                If selectedRow.Length > 0 Then
                    ' Select skips deleted rows by default, so a name repeated in the list removes
                    ' one further matching row each time.
                    selectedRow(0).Delete()
                End If
            Catch ex As Exception
                Dim msg As String = ex.Message
            End Try
        Next


        Try
            Dim idbxfile As String = LandaVik.Folders.GET_Directory_Data_ECT("")
            Dim tempIDBXfull As String = System.IO.Path.Combine(idbxfile, "User", "mru.PRLX")

            EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.MyWrite_GENERAL_MACRO(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, dataSetProfile, LandaVik.LorneNex.DatabaseTypeEnum.IDBX_PROFILE_DBT, tempIDBXfull, False)
        Catch ex As Exception
            Dim msg As String = ex.Message
        End Try
    End Sub

    ' Aggiungo il record del profilo nel file mru se non c'è
    Public Sub AddProfileIfMissing(strName As String) 'Categoria funzioni: DB
        ' Appends a row with an empty Description and LastUsedDate 0 only if no row has this Name,
        ' and rewrites mru.PRLX either way. A time of 0 sorts the profile last in
        ' GetRecentProfiles.
        Dim idbxfile As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        Dim tempIDBXfull As String = System.IO.Path.Combine(idbxfile, "User", "mru.PRLX")

        Try
            Dim selectedRow() As DataRow
            selectedRow = dataSetProfile.Tables("Profile").Select("Name = '" & Replace(strName, "'", "''") & "'")
            If selectedRow.Length = 0 Then
                Dim newRow As DataRow
                newRow = dataSetProfile.Tables("Profile").NewRow
                newRow("Name") = strName
                newRow("Description") = ""
                newRow("LastUsedDate") = 0
                dataSetProfile.Tables("Profile").Rows.Add(newRow)
            End If

            EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.MyWrite_GENERAL_MACRO(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, dataSetProfile, LandaVik.LorneNex.DatabaseTypeEnum.IDBX_PROFILE_DBT, tempIDBXfull, False)
        Catch ex As Exception
            Dim msg As String = ex.Message
        End Try
    End Sub

    ' Restituisce true se il record esiste
    Public Function TryGetProfileInfo(strName As String, ByRef strDescription As String, ByRef longDateTime As Long) As Boolean 'Categoria funzioni: DB
        ' Fills the ByRef arguments from the stored record and returns True if it exists. When it
        ' does not, they are overwritten with "" and 0.
        Dim mru As ProfileInfo
        mru = FindProfileRecord(strName)
        strDescription = mru.Description
        longDateTime = mru.LastUsedTime

        Return Not mru.IsMissing
    End Function

    ''' <summary>
    ''' Packs the values into a ProfileInfo. SaveProfileRecord then inserts or updates the row and
    ''' writes the file on every call.
    ''' </summary>
    Public Sub SetProfileInfo(strName As String, strDescription As String, longDateTime As Long) 'Categoria funzioni: DB
        Dim mru As New ProfileInfo

        mru.Description = strDescription
        mru.LastUsedTime = longDateTime

        SaveProfileRecord(strName, mru)

    End Sub

    ''' <summary>
    ''' Keeps the stored description (empty for an unknown name) and sets the time to now in UTC
    ''' file time, creating the row if needed.
    ''' </summary>
    Public Sub TouchProfile(strName As String) 'Categoria funzioni: DB
        Dim strDescription As String = ""
        Dim longDateTime As Long

        TryGetProfileInfo(strName, strDescription, longDateTime)

        longDateTime = Now.ToFileTimeUtc
        SetProfileInfo(strName, strDescription, longDateTime)
    End Sub

    ''' <summary>
    ''' Replaces only the description and carries over the stored time. An unknown name gets a new
    ''' row with time 0.
    ''' </summary>
    Public Sub UpdateProfileDescription(strName As String, strDescription As String) 'Categoria funzioni: DB
        Dim vecDescription As String = ""
        Dim vecDateTime As Long

        TryGetProfileInfo(strName, vecDescription, vecDateTime)
        SetProfileInfo(strName, strDescription, vecDateTime)

    End Sub

    ''' <summary>
    ''' Reconciles the MRU table with a list of profile folder paths in two passes. First, a folder
    ''' containing FOLDERNAME.PDBX gets a row timed by that file's last write, but only if no row
    ''' exists yet. Second, each row whose upper-cased Name matches no folder base name is collected
    ''' and removed by DeleteProfiles in one write. Empty list entries are skipped in both passes.
    ''' </summary>
    Public Sub RemoveStaleProfiles(sourceCustomerDirList() As String)  'Categoria funzioni: standard general LEAVE ME
        Dim Dirindex As Integer
        Dim lniDateTime As Long
        For Dirindex = 0 To sourceCustomerDirList.Length - 1
            If sourceCustomerDirList(Dirindex) <> "" Then

                ' controllo contenuto file pdbx nella dir, lo metto nell'MRU solo se esiste il file pdbx.
                Dim fileNamepdbx As String = System.IO.Path.GetFileNameWithoutExtension(sourceCustomerDirList(Dirindex)).ToUpper()
                Dim fullPathPdbx As String = sourceCustomerDirList(Dirindex) & "\" & fileNamepdbx & ".PDBX"
                If System.IO.File.Exists(fullPathPdbx) Then

                    Dim strDescription As String = ""
                    Dim fileWriteTime As DateTime = FileDateTime(fullPathPdbx)

                    ' Rows that already exist keep their time; only new profiles take the file's
                    ' write time.
                    If Not TryGetProfileInfo(fileNamepdbx, strDescription, lniDateTime) Then
                        SetProfileInfo(fileNamepdbx, strDescription, fileWriteTime.ToFileTimeUtc())
                    Else
                    End If

                End If
            End If
        Next

        ' per precauzione ricarico la lista del database 
        ' tolgo dalla lista tutti quelli che non esistono più sul disco
        Dim profilesToRemoveList As List(Of String) = New List(Of String)
        Dim dt As DataTable
        dt = GetProfileTable()

        Dim row As DataRow
        For Each row In dt.Rows
            Dim strNameFileDatabaseAbbr As String = CType(row("Name"), String).ToUpper
            Dim strNameFileDatabaseAbbrDeleted As Boolean = False
            For Dirindex2 As Integer = 0 To sourceCustomerDirList.Length - 1
                If sourceCustomerDirList(Dirindex2) <> "" Then
                    Dim sourceCustomerFileAName As String = System.IO.Path.GetFileNameWithoutExtension(sourceCustomerDirList(Dirindex2)).ToUpper()
                    If sourceCustomerFileAName = strNameFileDatabaseAbbr Then
                        ' The flag is True when the row's name matches a listed folder, meaning
                        ' the row is kept.
                        strNameFileDatabaseAbbrDeleted = True
                        Exit For
                    End If
                End If
            Next
            If strNameFileDatabaseAbbrDeleted = False Then
                profilesToRemoveList.Add(strNameFileDatabaseAbbr)
            End If
        Next

        ' Remove all profile names
        If (profilesToRemoveList.Count > 0) Then
            ' Only rows with no matching folder are deleted, so an empty folder list clears the
            ' whole table.
            DeleteProfiles(profilesToRemoveList)

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Returns up to value profiles, newest LastUsedDate first, with names and descriptions
    ''' upper-cased and times turned back into UTC DateTimes. For example, value 3 with rows timed
    ''' 5, 9 and 7 returns 9, 7, 5. The array is trimmed to the count actually filled; if no named
    ''' row exists, it keeps value default elements.
    ''' </summary>
    Public Function GetRecentProfiles(ByVal value As Integer) As LandaVik.ProfileModule.Profiledata()  'Categoria funzioni: standard general LEAVE ME
        Dim ris(value - 1) As LandaVik.ProfileModule.Profiledata
        Dim orderRiturn As Integer = -1 ' azzerato, mettere value -1 se si vuole contare partendo da 1

        ' ordino il ris 
        Dim dataProfileDt As DataTable = GetProfileTable()

        Dim dataview As DataView = dataProfileDt.DefaultView
        ' Sorting the DefaultView and copying it with ToTable leaves the row order of the
        ' underlying table unchanged. The Sort stays set on that shared view afterwards.
        dataview.Sort = "LastUsedDate desc"
        Dim orderedDataProfileDt As DataTable = dataview.ToTable()

        Dim dataRow As DataRow
        Dim countRow As Integer
        ' routine che sembra sbagliata, perchè value è l'ultimo profilo 
        For countRow = 0 To orderedDataProfileDt.Rows.Count - 1
            dataRow = orderedDataProfileDt.Rows(countRow)
            ' Rows without a Name are skipped and do not take a slot.
            If dataRow("Name") Is System.DBNull.Value Then
                Continue For
            End If
            Dim nameProfiledata As String = CType(dataRow("Name"), String).ToUpper
            Dim descriptionProfiledata As String = CType(dataRow("Description"), String).ToUpper
            ' The stored Int64 is rebuilt through CStr, Val and CLng, then read as a UTC file
            ' time.
            Dim dateProfileData As DateTime = DateTime.FromFileTimeUtc(CLng(Val(CStr(dataRow("LastUsedDate")))))
            orderRiturn = orderRiturn + 1
            ris(orderRiturn).nameP = nameProfiledata
            ris(orderRiturn).descriptionP = descriptionProfiledata
            ris(orderRiturn).dateP = dateProfileData
            ' Stops once index value - 1, the last slot, is filled.
            If (orderRiturn = value - 1) Then
                Exit For
            End If
        Next

        ' if no data ecr is found return
        If orderRiturn >= 0 Then
            ReDim Preserve ris(orderRiturn)
        End If

        Return ris

    End Function

    ''' <summary>
    ''' Profile integrity check. If any direct subfolder of prgDirectory has one of the extensions
    ''' tested below, CopyTemplateProfile is asked to create prgDirectory\profDirName.PDBX when it
    ''' is missing.
    ''' </summary>
    Public Sub EnsureDefaultProfileFile(prgDirectory As String, ByVal profDirName As String)
        ' Verifica dell'integrità del profilo
        ' Se Manca qualche file essenziale del profilo lo creo.
        ' Routine di check out degli elementi e file essenziali del profilo finito
        ' Se esiste almeno una directory .WIN oppure CWD oppure ELN allora va 
        ' creato almeno il PDBX di profilo

        ' Verifica esistenza file necessari allo startup
        Dim prof_1 As Boolean = False

        ' GetDirectories is not recursive, so only direct children count. A missing prgDirectory
        ' throws to the caller.
        Dim strStartStops() As String = System.IO.Directory.GetDirectories(prgDirectory)
        For Each strStartStop As String In strStartStops
            Dim ext As String = System.IO.Path.GetExtension(strStartStop).ToUpper
            ' The test is True for .WIN, .CWD, .ELN or .SUS. A subfolder Demo.cwd gives .CWD after
            ' ToUpper and matches.
            If Not (ext <> ".WIN" AndAlso ext <> ".CWD" AndAlso ext <> ".ELN") OrElse ext = ".SUS" Then
                ' trovato uno start stop, metto il controllo e creo il file se manca.
                prof_1 = True
                Exit For
            End If
        Next

        If prof_1 = True Then
            ' crea file questo profilo ne ha bisogno
            CopyTemplateProfile(prgDirectory, profDirName)
        End If
    End Sub

    ''' <summary>
    ''' Creates dirprofilo\profiledirname.PDBX from the installation's templates\template.XDBX only
    ''' when the PDBX does not exist yet, so an existing database is never replaced. A missing
    ''' template or a failed copy ends silently.
    ''' </summary>
    Public Sub CopyTemplateProfile(ByVal dirprofilo As String, ByVal profiledirname As String)
        Dim fname As String = dirprofilo & "\" & profiledirname & ".PDBX"

        If System.IO.File.Exists(fname) = False Then
            If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("") & "\templates\template.XDBX") = True Then

                Try
                    ' spero venga restituita l'eccezione se non esiste il file
                    My.Computer.FileSystem.CopyFile(LandaVik.Folders.GET_Directory_Installation_ECT("") & "\templates\template.XDBX", fname, True)
                Catch
                    Return
                End Try


            Else
                Return
            End If

        End If
    End Sub

    ''' <summary>
    ''' Shows the open dialog and passes the chosen path to ImportXipProfile. Cancelling (an empty
    ''' path) does nothing.
    ''' </summary>
    Public Sub OpenProfileFromDialog()
        'Categoria funzioni: standard general LEAVE ME
        '*******************************************************************************************************
        'Name: Sub OpenProfileDirectory()
        'Reason:
        'Visualizzo la finestra dialet per aprire un profilo
        'Inputs: nessuno
        'outputs: nessuno
        '*******************************************************************************************************
        Dim dirProfile As String
        dirProfile = ShowOpenProfileDialog()
        If dirProfile = "" Then
            Return
        End If

        EcuMainMenuApp.MainMenuStartup.ImportXipProfile(dirProfile)
    End Sub


    ''' <summary>
    ''' Imports a profile archive chosen in the open dialog, reloads the device list, refreshes five
    ''' tools' enabled state, and returns True. It returns False without any dialog while a window
    ''' named TELLARODN_DEVICELIST_MSG_MANAGER exists, and False on cancel.
    ''' </summary>
    Public Function OpenProfileAndDevices(EVA As Boolean, bypassProgressBar As Boolean) As Boolean
        Dim returnE As Boolean = False
        'Categoria funzioni: standard general LEAVE ME
        '*******************************************************************************************************
        'Name: Sub OpenProjectDirectory()
        'Reason:
        'Visualizzo la finestra dialet per aprire un progetto
        'Inputs: nessuno
        'outputs: nessuno
        '*******************************************************************************************************
        Dim deviceListMessageManagerRunning As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DEVICELIST_MSG_MANAGER")
        If deviceListMessageManagerRunning Then
            Return returnE
        End If


        Dim dirProject As String
        dirProject = ShowOpenProfileDialog()
        If dirProject = "" Then
            Return returnE
        End If

        ' EVA and bypassProgressBar pass straight through to ImportProfileArchive.
        EcuMainMenuApp.MainMenuStartup.ImportProfileArchive(dirProject, EVA, bypassProgressBar)

        ' The device list is reloaded only after the import, and the tool states are refreshed
        ' only after the reload.
        Dim devListTable As DataTable = EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, ToolWindowManagement.ToolWindowController.GetMainMenuWindowName(), False, False, EcuMainMenuApp.MainMenuStartup.IsMinimizeAllowed)

        ProcessLauncher.ToolLauncher.RefreshToolEnabled("MelriZa")
        ProcessLauncher.ToolLauncher.RefreshToolEnabled("DalmeTra")
        ProcessLauncher.ToolLauncher.RefreshToolEnabled("ZenteVex")
        ProcessLauncher.ToolLauncher.RefreshToolEnabled("ECTASAP3")
        ProcessLauncher.ToolLauncher.RefreshToolEnabled("EvteLio")

        returnE = True

        Return returnE
    End Function

    ''' <summary>
    ''' Returns False for Nothing, when Caratteri_proibiti returns True for fname against the list
    ''' of ASCII letters, digits, space, hyphen and underscore, or when fname contains a character
    ''' from Path.GetInvalidFileNameChars.
    ''' </summary>
    Public Function IsValidProfileName(ByVal fname As String) As Boolean
        'Chiama su file e titolo
        If fname Is Nothing Then
            Return False
        End If

        If LandaVik.StringModule.Caratteri_proibiti(fname, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then
            Return False
        End If

        Try
            ' Intersect treats the string as a sequence of Char, so Any is True as soon as one
            ' character of fname is an invalid file-name character.
            Return Not fname.Intersect(System.IO.Path.GetInvalidFileNameChars()).Any()
        Catch e As Exception
            Return False
        End Try

    End Function

End Module
End Namespace
