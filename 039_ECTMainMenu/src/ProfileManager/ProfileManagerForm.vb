' Manages user profiles, each stored as a folder NAME.USR under the data directory's \USER\ folder
' that holds a NAME.PDBX database. The profile list is rebuilt from those folders, and changing
' the selection loads the profile's description, device lists and conversion formula. Duplicate,
' rename, delete and new-profile actions change the folders on disk and then rebuild the list.
' Opening or creating a profile makes it the active profile, stores it in the registry, updates
' the main menu and closes the form. A timer greys the import button while a process identified by
' a window name is running. Option Compare Text makes the = and InStr string tests here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Threading

Namespace ProfileManager
Partial Friend Class ProfileManagerForm
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Holds the import button's original text colour, captured at the end of Load. The timer and
    ''' FormClosing restore this colour after the timer has greyed the button.
    ''' </summary>
    Dim _ImportProfile_clr As Color


    ''' <summary>
    ''' The timer is stopped before the colour is restored, so no later tick can grey the button
    ''' again. The handler is removed after RefreshProfileList because the refresh changes the
    ''' selection, which reaches SelectConversionFormula, and that method attaches the handler
    ''' again. Removing it first would therefore be undone. Thread.Sleep blocks the UI thread for
    ''' 300 ms.
    ''' </summary>
    Private Sub frmSelUser_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Disable the timer that checks other session attachments
        TimerDeviceIsOn.Enabled = False

        If Importprofile.ForeColor <> _ImportProfile_clr Then
            Importprofile.ForeColor = _ImportProfile_clr
        End If

        ' Let the GUI update before performing any other action.
        Thread.Sleep(300)

        RefreshProfileList()


        RemoveHandler ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged

    End Sub
	
    ''' <summary>
    ''' Escape closes the form through CloseForm, which refreshes the list before closing.
    ''' </summary>
    Private Sub frmSelUser_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                CloseForm()
        End Select
    End Sub

    ''' <summary>
    ''' The combo stays hidden, with no data source, unless the XML file exists, parses, and
    ''' contains a "Group" table. Any parse error is swallowed and leaves it hidden. Its display
    ''' column is the current language code and its value column is "ID". The change handler is
    ''' attached before RefreshProfileList, whose selection change calls SelectConversionFormula,
    ''' and that method detaches and reattaches the handler around its own changes.
    ''' </summary>
    Private Sub FrmSelUser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ConversionFormulas.Visible = False
        ConversionFormulas.DataSource = Nothing
        If System.IO.File.Exists(GallaNor.EvneZa.Nome_File_Memorizzazione_ConversionFormulas) = True Then
            Try
                Dim _local_dst As New DataSet
                _local_dst.ReadXml(GallaNor.EvneZa.Nome_File_Memorizzazione_ConversionFormulas)
                If _local_dst.Tables.Contains("Group") = True Then
                    ConversionFormulas.DataSource = _local_dst.Tables("Group")
                    ConversionFormulas.DisplayMember = EcuMainMenuApp.MainMenuStartup.LanguageCode
                    ConversionFormulas.ValueMember = "ID"
                    ConversionFormulas.Visible = True
                End If
            Catch ex As Exception

            End Try
        End If
        

        AddHandler ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged


        ' Carico la lingua nel form. 
        ' Passo il the name because if you set in NAME in Form window the SetControlLanguage does not work.
        IxneLor.FormAndControlModule.Carico_lingua_form(TelvaVik.MenuItemHelper.MenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, Me, Name, False)

        ' Tooltip texts store line breaks as the two characters backslash and n. They are replaced
        ' with CRLF so each tooltip shows on several lines.
        HelpToolTip.SetToolTip(Importprofile, Replace(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("ToolTip", "IMPORT_PROFILE", Nothing), "\n", vbCrLf))
        HelpToolTip.SetToolTip(ExportProfile, Replace(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("ToolTip", "EXPORT_PROFILE", Nothing), "\n", vbCrLf))
        HelpToolTip.SetToolTip(reassigncommand, Replace(TelvaVik.MenuItemHelper.GetMenuItemWithArgs("ToolTip", "REASSIGN_DEVICES", Nothing), "\n", vbCrLf))

        ' Elenco dei nomi dei profili.
        RefreshProfileList()

        ' The default colour is captured before the timer is enabled, because every tick may
        ' restore the button to this value.
        _ImportProfile_clr = Importprofile.ForeColor
        ' Enable the timer that checks other session attachments
        TimerDeviceIsOn.Enabled = True
    End Sub

    ''' <summary>
    ''' A double click opens the profile. That makes it active and closes the form.
    ''' </summary>
    Private Sub ListaNomi_MouseDoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles ListaNomi.MouseDoubleClick
        OpenSelectedProfile()

    End Sub

    ''' <summary>
    ''' Both a text change and a selection change re-evaluate the buttons. Only a selection change
    ''' also loads the profile's details.
    ''' </summary>
    Private Sub ListaNomi_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListaNomi.TextChanged
        UpdateProfileButtons()
    End Sub

    Private Sub ListaNomi_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListaNomi.SelectedIndexChanged
        UpdateProfileButtons()

        LoadProfile()

    End Sub

    ''' <summary>
    ''' The three buttons are disabled first and enabled again only when the profile's database file
    ''' exists. For example, a list text of " bob " becomes BOB and is checked as
    ''' &lt;data&gt;\USER\BOB.USR\BOB.PDBX. An empty name, or a missing file, leaves all three
    ''' disabled.
    ''' </summary>
    Public Sub UpdateProfileButtons()

        SaveDescription.Enabled = False
        DeleteProfile.Enabled = False
        DuplicateProfile.Enabled = False

        Dim lcl_pippo As String = Trim(UCase(ListaNomi.Text))

        If lcl_pippo = "" Then Exit Sub

        Dim lcl_profile_db_file_name As String = LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + lcl_pippo + ".USR" + "\" + lcl_pippo + ".PDBX"

        If System.IO.File.Exists(lcl_profile_db_file_name) = False Then Exit Sub

        SaveDescription.Enabled = True
        DeleteProfile.Enabled = True
        DuplicateProfile.Enabled = True

    End Sub

    ''' <summary>
    ''' Every typed character is discarded, so the list's text can only change through selection or
    ''' code.
    ''' </summary>
    Private Sub ListaNomi_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles ListaNomi.KeyPress

        eventArgs.Handled = True

    End Sub

    Public Sub CloseForm()
        RefreshProfileList()
        Me.Close()

    End Sub
    ''' <summary>
    ''' Reads the profile's ConversionFormula/GroupID setting and selects the matching row in the
    ''' combo. A setting that is missing or not an integer counts as 0. If no row, or more than one
    ''' row, has that ID, the row with ID 0 is used; if that also fails, the combo is hidden. The
    ''' handler is detached first, so these changes are not written back to the settings.
    ''' </summary>
    Public Sub SelectConversionFormula(ByVal TheProfileName As String)

        ' when you change profile you must change the conversionformula used on it.
        RemoveHandler ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged

        Try

            Dim _SettingValue_str As String
            Dim _flag As Boolean
            Dim _value_int As Integer

            _flag = False
            _SettingValue_str = EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.Carica_SingoloSettaggio(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, TheProfileName, "ConversionFormula", "GroupID", _flag)
            _value_int = 0
            If _flag = True Then
                If LandaVik.StringModule.IsInt(_SettingValue_str) = True Then
                    _value_int = CType(_SettingValue_str, Integer)
                End If
            End If

            If ConversionFormulas.DataSource Is Nothing = True Then
                ConversionFormulas.Visible = False
            Else
                ' Str(3) returns " 3" with a leading space for the sign, so Trim is needed to
                ' build the filter "ID = 3". The combo item is then found by the row's text in the
                ' current language column.
                If CType(ConversionFormulas.DataSource, System.Data.DataTable).Select("ID = " + Trim(Str(_value_int))).Length = 1 Then
                    ConversionFormulas.SelectedIndex = ConversionFormulas.FindStringExact(CType(ConversionFormulas.DataSource, System.Data.DataTable).Select("ID = " + Trim(Str(_value_int)))(0)(EcuMainMenuApp.MainMenuStartup.LanguageCode))
                Else
                    If CType(ConversionFormulas.DataSource, System.Data.DataTable).Select("ID = 0").Length = 1 Then
                        ConversionFormulas.SelectedIndex = ConversionFormulas.FindStringExact(CType(ConversionFormulas.DataSource, System.Data.DataTable).Select("ID = 0")(0)(EcuMainMenuApp.MainMenuStartup.LanguageCode))
                    Else
                        ConversionFormulas.Visible = False
                    End If
                End If
            End If


        Catch ex As Exception
            ' The exception path returns before the AddHandler at the end. The handler therefore
            ' stays detached until a later call finishes normally.
            ConversionFormulas.Visible = False
            Exit Sub

        End Try

        AddHandler ConversionFormulas.SelectedIndexChanged, AddressOf ConversionFormulas_SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' The list is disabled and cleared, then filled again from the \USER\ folders. That folder
    ''' must exist, otherwise GetDirectories throws. A profile is listed only if its PDBX exists, or
    ''' can be created by EnsureDefaultProfileFile. Afterwards the active profile is selected, or
    ''' the first entry if the active one is absent. Each selection raises SelectedIndexChanged and
    ''' so calls LoadProfile.
    ''' </summary>
    Public Sub RefreshProfileList()

        ' la list delle directory contente i nomi dei profili.
        ListaNomi.Enabled = False
        ListaNomi.Items.Clear()
        Dim Name_str As String
        Dim app As Integer
        Dim profdirs() As String = System.IO.Directory.GetDirectories(LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\", "*.USR")
        If profdirs.Length > 0 Then
            For app = 0 To profdirs.Length - 1
                ' GetDirectories with a three-letter extension pattern also matches longer
                ' extensions such as ".USRX". The extension is therefore checked again exactly.
                If System.IO.Path.GetExtension(profdirs(app)).ToUpper = ".USR" Then
                    Name_str = System.IO.Path.GetFileNameWithoutExtension(profdirs(app)).ToUpper
                    Dim lcl_profile_db_file_name As String = LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + Name_str + ".USR" + "\" + Name_str + ".PDBX"
                    ''check the db here

                    EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.CheckProfileDatabaseFileName(lcl_profile_db_file_name)

                    Dim _file_pdbx_before As Boolean = System.IO.File.Exists(lcl_profile_db_file_name)
                    If _file_pdbx_before = False Then
                        ' No file pdbx.
                        ' Create the pdbx db file
                        UserProfiles.ProfileManagement.EnsureDefaultProfileFile(LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + Name_str + ".USR", Name_str)
                        ' The existence check runs again after EnsureDefaultProfileFile, so a
                        ' profile whose database could not be created is left out of the list.
                        _file_pdbx_before = System.IO.File.Exists(lcl_profile_db_file_name)
                    End If

                    If _file_pdbx_before = True Then
                        ListaNomi.Items.Add(Name_str)
                    End If
                End If
            Next app
            If ListaNomi.Items.Count > 0 Then
                For app = 0 To ListaNomi.Items.Count - 1
                    ' Both names are upper-cased, so "Bob" and "BOB" match the same entry.
                    If UCase(EcuMainMenuApp.MainMenuStartup.ActiveProfileName) = UCase(ListaNomi.Items(app).ToString) Then
                        ListaNomi.SelectedIndex = app
                        Exit For
                    End If
                Next app
                If ListaNomi.SelectedIndex < 0 Then
                    ListaNomi.SelectedIndex = 0
                End If
            End If
        End If

        ListaNomi.Enabled = True

    End Sub
	
    ''' <summary>
    ''' Copies the selected profile's folder to a new name entered by the user. The prompt repeats
    ''' until IsValidProfileName accepts the name, and an empty answer or Cancel ends it. Everything
    ''' from the first dot onward is dropped, so "NEW.OLD" gives \USER\NEW.USR. If that folder
    ''' already exists, nothing is copied and no message is shown.
    ''' </summary>
    Sub DuplicateSelectedProfile(ByVal SENDER As ProfileManagerForm, ByVal LISTADESCRIZIONI As System.Windows.Forms.Control)

        Dim _ProfileName_NEW_Str As String = ""
        Dim CP1_PACON_PROFILE_NAME_STR As String
        Dim CP2_PACON_PROFILE_NAME_NEW_STR As String = ""

        ' Leggi il contenuto delle controls.
        CP1_PACON_PROFILE_NAME_STR = SENDER.ListaNomi.Text

        ' Nome del profilo
        CP1_PACON_PROFILE_NAME_STR = UCase(Trim(LandaVik.StringModule.PULISCI_STRINGA(CP1_PACON_PROFILE_NAME_STR, False, False)))

        ' Esco se il Nome è iniziale.
        If CP1_PACON_PROFILE_NAME_STR = "" Then
            Exit Sub
        End If

        ' richiedo il nuovo nome.
        Dim OptionKey_Str_Array() As String = {}

        Dim User_Canceled As Boolean
        Do
            CP2_PACON_PROFILE_NAME_NEW_STR = UCase(Trim(IxneLor.FormAndControlModule.Gestione_InputBox(My.Forms.MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, 0, OptionKey_Str_Array, "", "", User_Canceled, False)))
            If CP2_PACON_PROFILE_NAME_NEW_STR = "" Or User_Canceled = True Then
                Exit Sub
            End If

        Loop While UserProfiles.ProfileManagement.IsValidProfileName(CP2_PACON_PROFILE_NAME_NEW_STR) = False

        CP2_PACON_PROFILE_NAME_NEW_STR = UCase(CP2_PACON_PROFILE_NAME_NEW_STR)

        If InStr(CP2_PACON_PROFILE_NAME_NEW_STR, ".") Then
            CP2_PACON_PROFILE_NAME_NEW_STR = Microsoft.VisualBasic.Left$(CP2_PACON_PROFILE_NAME_NEW_STR, InStr(CP2_PACON_PROFILE_NAME_NEW_STR, ".") - 1)
        End If

        ' Nome iniziale del profilo
        _ProfileName_NEW_Str = LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\"

        ' Aggiungo estensione
        _ProfileName_NEW_Str = _ProfileName_NEW_Str + CP2_PACON_PROFILE_NAME_NEW_STR + ".USR"
        ' Non esiste lascio il tutto così come era.
        If System.IO.Directory.Exists(_ProfileName_NEW_Str) = False Then

            ' From here on, _CurrentProfileName_Str holds the target folder and
            ' _ProfileName_NEW_Str is rebuilt as the source folder. CopyProfileFolder therefore
            ' receives the source first and the target second.
            Dim _CurrentProfileName_Str As String = _ProfileName_NEW_Str

            _ProfileName_NEW_Str = UCase(CP1_PACON_PROFILE_NAME_STR)

            ' Nome iniziale del profilo
            _ProfileName_NEW_Str = LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + _ProfileName_NEW_Str

            ' Aggiungo estensione
            _ProfileName_NEW_Str = _ProfileName_NEW_Str + ".USR"

            UserProfiles.ProfileManagement.CopyProfileFolder(_ProfileName_NEW_Str, _CurrentProfileName_Str)

            ' Elenco dei nomi dei profili.
            RefreshProfileList()
        End If

    End Sub

    ''' <summary>
    ''' Renames the selected profile's folder, renames the NAME.PDBX and NAME.PDB files inside it,
    ''' and rewrites the &lt;Profile&gt; tags in the files that ScanForProfile returns. If the
    ''' active profile was renamed, the active name and the registry are updated too. The dot
    ''' stripping applies to the old name only. If the target folder exists, the method returns
    ''' before anything changes.
    ''' </summary>
    Sub RenameSelectedProfile(ByVal SENDER As ProfileManagerForm, ByVal LISTADESCRIZIONI As System.Windows.Forms.Control)

        '  Rinomina:

        Dim CP1_PACON_PROFILE_NAME_STR As String = ""
        Dim CP2_PACON_PROFILE_NAME_NEW_STR As String = ""
        Dim CP1_PACON_PROFILE_NAME_NEW_STR As String = ""

        ' Leggi il contenuto delle controls.
        CP1_PACON_PROFILE_NAME_NEW_STR = SENDER.ListaNomi.Text

        ' Nome del profilo
        CP1_PACON_PROFILE_NAME_NEW_STR = UCase(Trim(LandaVik.StringModule.PULISCI_STRINGA(CP1_PACON_PROFILE_NAME_NEW_STR, False, False)))

        ' Esco se il Nome è iniziale.
        If CP1_PACON_PROFILE_NAME_NEW_STR = "" Then
            Exit Sub
        End If
        CP1_PACON_PROFILE_NAME_STR = UCase(CP1_PACON_PROFILE_NAME_NEW_STR)
        If InStr(CP1_PACON_PROFILE_NAME_STR, ".") Then
            CP1_PACON_PROFILE_NAME_STR = Microsoft.VisualBasic.Left$(CP1_PACON_PROFILE_NAME_STR, InStr(CP1_PACON_PROFILE_NAME_STR, ".") - 1)
        End If

        ' richiedo il nuovo nome.
        Dim OptionKey_Str_Array() As String = {}

        Dim User_Canceled As Boolean
        Do
            CP2_PACON_PROFILE_NAME_NEW_STR = UCase(Trim(IxneLor.FormAndControlModule.Gestione_InputBox(My.Forms.MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, 1, OptionKey_Str_Array, CP1_PACON_PROFILE_NAME_STR, "", User_Canceled, False)))
            If CP2_PACON_PROFILE_NAME_NEW_STR = "" Or User_Canceled = True Then
                Exit Sub
            End If

        Loop While UserProfiles.ProfileManagement.IsValidProfileName(CP2_PACON_PROFILE_NAME_NEW_STR) = False


        ' La variabile con il valore della directory contente tutti i file USR.
        Dim _CurrentProfileName_Str As String = LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + CP1_PACON_PROFILE_NAME_STR + ".USR"
        ' Aggiungo estensione
        Dim _ProfileName_NEW_Str As String = LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + CP2_PACON_PROFILE_NAME_NEW_STR + ".USR"
        ' The target profile already exists.
        If System.IO.Directory.Exists(_ProfileName_NEW_Str) = True Then
            Exit Sub
        End If
        ' Example: BOB renamed to ANNA moves \USER\BOB.USR to \USER\ANNA.USR. The files inside are
        ' then renamed from BOB.PDBX to ANNA.PDBX and from BOB.PDB to ANNA.PDB.
        System.IO.Directory.Move(_CurrentProfileName_Str, _ProfileName_NEW_Str)

        ' Rinomino i file contenti i PDBX, PDB.

        If System.IO.Directory.Exists(_ProfileName_NEW_Str) = True Then
            If System.IO.File.Exists(_ProfileName_NEW_Str + "\" + CP1_PACON_PROFILE_NAME_STR + ".PDBX") = True Then
                System.IO.File.Move(_ProfileName_NEW_Str + "\" + CP1_PACON_PROFILE_NAME_STR + ".PDBX", _ProfileName_NEW_Str + "\" + CP2_PACON_PROFILE_NAME_NEW_STR + ".PDBX")
            End If
            If System.IO.File.Exists(_ProfileName_NEW_Str + "\" + CP1_PACON_PROFILE_NAME_STR + ".PDB") = True Then
                System.IO.File.Move(_ProfileName_NEW_Str + "\" + CP1_PACON_PROFILE_NAME_STR + ".PDB", _ProfileName_NEW_Str + "\" + CP2_PACON_PROFILE_NAME_NEW_STR + ".PDB")
            End If
        End If


        ' Modifico anche il file xml che indica quale db appartiene a quale user. 
        Dim lclFile_coll As New Collection
        ProfileScanning.ProfileFileScanner.ScanForProfile(CP1_PACON_PROFILE_NAME_STR, lclFile_coll)
        Dim _app As Integer
        Dim CollCount_int As Integer = lclFile_coll.Count
        Dim fileReader As String
        ' A VB Collection is indexed from 1, hence 1 To Count. String.Replace is ordinal and
        ' ignores Option Compare Text, so only tags written exactly as <Profile>BOB</Profile> in
        ' upper case are rewritten.
        For _app = 1 To CollCount_int
            fileReader = System.IO.File.ReadAllText(lclFile_coll(_app))
            fileReader = fileReader.Replace("<Profile>" + CP1_PACON_PROFILE_NAME_STR + "</Profile>", "<Profile>" + CP2_PACON_PROFILE_NAME_NEW_STR + "</Profile>")
            System.IO.File.WriteAllText(lclFile_coll(_app), fileReader)
        Next _app


        ' Aggiorno la variabile se è stato rinominato l'utente loggato
        If UCase(EcuMainMenuApp.MainMenuStartup.ActiveProfileName) = UCase(CP1_PACON_PROFILE_NAME_STR) Then
            EcuMainMenuApp.MainMenuStartup.ActiveProfileName = CP2_PACON_PROFILE_NAME_NEW_STR

            GallaNor.CommonModuleAC.CorreggiUserName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

            EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.CheckProfileDatabaseFileHealth(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, EcuMainMenuApp.MainMenuStartup.ActiveProfileName)
            LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

        End If

        ' The main menu label is set even when another profile was renamed, and then it simply
        ' shows the unchanged active name.
        My.Forms.MainMenuForm.profilefunctions.Text = EcuMainMenuApp.MainMenuStartup.ActiveProfileName

        ' Elenco dei nomi dei profili.
        RefreshProfileList()

    End Sub

    ''' <summary>
    ''' Deletes the selected profile's folder after a Yes/No confirmation whose default button is
    ''' No. Only a No answer cancels the delete. The active profile cannot be deleted; it shows
    ''' message 83 instead. Entries matching *.WIN inside the folder are removed first, then the
    ''' whole folder. Errors on that last step are swallowed, and the list is refreshed in either
    ''' case.
    ''' </summary>
    Sub DeleteSelectedProfile(ByVal SENDER As ProfileManagerForm, ByVal LISTADESCRIZIONI As System.Windows.Forms.Control)


        Dim _ProfileName_Org_Str As String = ""
        Dim CP1_FN_STR As String = ""
        Dim CP1_PACON_PROFILE_NAME_NEW_STR As String = ""

        ' Leggi il contenuto delle controls.
        CP1_PACON_PROFILE_NAME_NEW_STR = SENDER.ListaNomi.Text

        ' Nome del profilo
        CP1_PACON_PROFILE_NAME_NEW_STR = UCase(Trim(LandaVik.StringModule.PULISCI_STRINGA(CP1_PACON_PROFILE_NAME_NEW_STR, False, False)))

        ' Esco se il Nome è iniziale.
        If CP1_PACON_PROFILE_NAME_NEW_STR = "" Then
            Exit Sub
        End If

        If UserProfiles.ProfileManagement.NormalizeName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName) = UserProfiles.ProfileManagement.NormalizeName(CP1_PACON_PROFILE_NAME_NEW_STR) Then
            Dim OptionKey_Str_Array() As String = {}
            IxneLor.FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 83S, OptionKey_Str_Array)
            Exit Sub
        End If

        ' Nome iniziale del profilo
        _ProfileName_Org_Str = _ProfileName_Org_Str + UCase(CP1_PACON_PROFILE_NAME_NEW_STR)
        If InStr(_ProfileName_Org_Str, ".") Then
            _ProfileName_Org_Str = LandaVik.StringModule.LeftSafe(_ProfileName_Org_Str, InStr(_ProfileName_Org_Str, ".") - 1)
        End If

        ' E chiedo che lo confermi.
        Dim First_Object_Key_Str_Array() As String = {" " + _ProfileName_Org_Str}
        Dim User_Key As MsgBoxResult = IxneLor.FormAndControlModule.Gestione_MsgBox(My.Forms.MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, (MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo), 1S, First_Object_Key_Str_Array)
        If User_Key = MsgBoxResult.No Then
            Exit Sub
        End If


        ' Elimino unicamente i files *.WIN in quanto non so se gli utne hanno messo degli ulteriori files.
        CP1_FN_STR = Dir(LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + _ProfileName_Org_Str + ".USR" + "\*.WIN", 16)
        ' Attribute 16 (vbDirectory) makes Dir return folders as well as normal files. Each match
        ' is then deleted recursively as NAME.WIN under the profile folder.
        While CP1_FN_STR <> ""
            CP1_FN_STR = UCase(CP1_FN_STR)
            If InStr(CP1_FN_STR, ".WIN") Then
                CP1_FN_STR = LandaVik.StringModule.LeftSafe(CP1_FN_STR, InStr(CP1_FN_STR, ".") - 1)
                System.IO.Directory.Delete(LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + _ProfileName_Org_Str + ".USR" + "\" + CP1_FN_STR + ".WIN", True)
            End If
            CP1_FN_STR = Dir()
        End While

        Try
            Dim directory As New System.IO.DirectoryInfo(LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + _ProfileName_Org_Str + ".USR")
            directory.Delete(True)

        Catch ex As Exception
            ' This DB is being read by someone.
        End Try

        ' Elenco dei nomi dei profili.
        RefreshProfileList()

    End Sub
	
    ''' <summary>
    ''' The profile table is initialized before the description is written. An empty name writes
    ''' nothing.
    ''' </summary>
    Public Sub SaveProfileDescription()

        Dim CP1_PACON_PROFILE_NAME_STR As String = ""
        '  Forza il salvataggio delle description.

        ' Testo il nome.
        CP1_PACON_PROFILE_NAME_STR = ListaNomi.Text
        CP1_PACON_PROFILE_NAME_STR = UCase(Trim(LandaVik.StringModule.PULISCI_STRINGA(CP1_PACON_PROFILE_NAME_STR, False, False)))
        If CP1_PACON_PROFILE_NAME_STR = "" Then
            Exit Sub
        End If

        ' Apro il database.
        UserProfiles.ProfileManagement.InitializeProfileTable()

        UserProfiles.ProfileManagement.UpdateProfileDescription(CP1_PACON_PROFILE_NAME_STR, Descrizione.Text)

    End Sub

    ''' <summary>
    ''' Runs whenever the selection changes. It shows the stored description, fills the device and
    ''' workspace lists, and then selects the conversion formula. The form stays disabled while the
    ''' lists are filled, so no other action can start during that time.
    ''' </summary>
    Public Sub LoadProfile()

        '  Visualizza la lista delle description
        Dim Name_STR As String
        Dim CP2_Description_Str As String
        Dim CP2_DateTime As Long

        Name_STR = ListaNomi.Text
        Name_STR = UCase(Trim(LandaVik.StringModule.PULISCI_STRINGA(Name_STR, False, False)))
        If Name_STR = "" Then
            Exit Sub
        End If

        CP2_Description_Str = ""
        UserProfiles.ProfileManagement.TryGetProfileInfo(Name_STR, CP2_Description_Str, CP2_DateTime)
        Descrizione.Text = CP2_Description_Str

        Me.Enabled = False
        EcuMainMenuApp.MainMenuStartup.FillDeviceProfileListBoxes(Name_STR, ListaDeviceCtrl, workspaceslistctrl)

        Me.Enabled = True
        SelectConversionFormula(Name_STR)

    End Sub

    ''' <summary>
    ''' A name that fails IsValidProfileName is treated as empty, so nothing happens. Writing the
    ''' cleaned name back to ListaNomi.Text raises TextChanged before CreateProfile makes the
    ''' profile active.
    ''' </summary>
    Public Sub OpenSelectedProfile()

        Dim _ProfileName_Change_Str As String

        ' Leggi il contenuto delle descriptions.
        _ProfileName_Change_Str = ListaNomi.Text

        ' Nome del profilo
        _ProfileName_Change_Str = UCase(Trim(LandaVik.StringModule.PULISCI_STRINGA(_ProfileName_Change_Str, False, False)))

        ' Prima di cambiare profilo controllo che sia un nome accettabile così da non mandare in crash il tutto.
        If UserProfiles.ProfileManagement.IsValidProfileName(_ProfileName_Change_Str) = False Then
            _ProfileName_Change_Str = ""
        End If

        ' Esco se il Nome è iniziale.
        If _ProfileName_Change_Str = "" Then
            Exit Sub
        End If

        ' Visualizzo il tutto.
        ListaNomi.Text = _ProfileName_Change_Str

        ' Carico i settaggio dello user profile.
        ' e le opportune texts.
        CreateProfile(_ProfileName_Change_Str)

    End Sub
    ''' <summary>
    ''' Used both to open an existing profile and to create a new one. It creates the \USER\ folder
    ''' and the profile folder if they are missing, and returns silently if either cannot be
    ''' created. It then copies the template, adds the profile record, and makes the profile active.
    ''' ActiveProfileName is set before RefreshProfileList, so the refreshed list selects this
    ''' profile. The form closes at the end.
    ''' </summary>
    Public Sub CreateProfile(ByVal TheProfileName As String)


        Dim CP1_PROFILE_NAME_STR As String
        Dim CP1_UI_USER_ACCOUNT_NEW_STR As String = ""


        CP1_PROFILE_NAME_STR = TheProfileName

        If System.IO.Directory.Exists(LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\") = False Then
            Try
                System.IO.Directory.CreateDirectory(LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\")
            Catch
                Exit Sub
            End Try
        End If


        CP1_UI_USER_ACCOUNT_NEW_STR = LandaVik.Folders.GET_Directory_Data_ECT("") + "\USER\" + CP1_PROFILE_NAME_STR + ".USR"
        If System.IO.Directory.Exists(CP1_UI_USER_ACCOUNT_NEW_STR) = False Then
            Try
                System.IO.Directory.CreateDirectory(CP1_UI_USER_ACCOUNT_NEW_STR)
            Catch
                Exit Sub
            End Try
        End If

        UserProfiles.ProfileManagement.CopyTemplateProfile(CP1_UI_USER_ACCOUNT_NEW_STR, CP1_PROFILE_NAME_STR)

        UserProfiles.ProfileManagement.AddProfileIfMissing(CP1_PROFILE_NAME_STR)

        ' The active name is always stored in upper case. RefreshProfileList and the delete check
        ' compare names in that form.
        EcuMainMenuApp.MainMenuStartup.ActiveProfileName = UCase(CP1_PROFILE_NAME_STR)

        GallaNor.CommonModuleAC.CorreggiUserName(EcuMainMenuApp.MainMenuStartup.ActiveProfileName)
        EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.CheckProfileDatabaseFileHealth(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.Agent32Service, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

        My.Forms.MainMenuForm.profilefunctions.Text = EcuMainMenuApp.MainMenuStartup.ActiveProfileName

        LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", EcuMainMenuApp.MainMenuStartup.ActiveProfileName)

        ' Elenco dei nomi dei profili.
        RefreshProfileList()

        My.Forms.MainMenuForm.RebuildProfileMenu()

        Me.Close()


    End Sub
    Private Sub ExitCommand_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitCommand.Click

        RefreshProfileList()
        Me.Close()

    End Sub

    Private Sub OpenProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OpenProfile.Click
        OpenSelectedProfile()
    End Sub

    Private Sub DuplicateProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DuplicateProfile.Click

        DuplicateSelectedProfile(Me, ListaNomi)
        Me.Enabled = True
    End Sub


    Private Sub DeleteProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DeleteProfile.Click

        DeleteSelectedProfile(Me, ListaNomi)
        Me.Enabled = True
    End Sub


    Private Sub SaveDescription_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SaveDescription.Click

        Dim CP1_PACON_PROFILE_NAME_STR As String

        ' Testo il nome.
        CP1_PACON_PROFILE_NAME_STR = UCase(Trim(ListaNomi.Text))
        If CP1_PACON_PROFILE_NAME_STR = "" Then
            SaveDescription.Enabled = False
            Me.Enabled = True
            Exit Sub
        End If

        SaveProfileDescription()
        Me.Enabled = True
    End Sub


    ''' <summary>
    ''' The form is disabled during the import. The list is rebuilt only when the import reports
    ''' success.
    ''' </summary>
    Private Sub ImportProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Importprofile.Click

        Me.Enabled = False
        If UserProfiles.ProfileManagement.OpenProfileAndDevices(False, False) = True Then
            RefreshProfileList()
        End If
        Me.Enabled = True
    End Sub


    ''' <summary>
    ''' The target profile name reaches AssignDeviceForm through the shared LastErrorMessage field.
    ''' An empty name skips the dialog. After the modal dialog closes, LoadProfile shows the changed
    ''' device assignments.
    ''' </summary>
    Private Sub ReassignCommand_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles reassigncommand.Click

        Dim CP1_PACON_PROFILE_NAME_STR As String

        ' Testo il nome.
        CP1_PACON_PROFILE_NAME_STR = UCase(Trim(ListaNomi.Text))

        ' Target del profilo.
        EcuMainMenuApp.MainMenuStartup.LastErrorMessage = CP1_PACON_PROFILE_NAME_STR

        If EcuMainMenuApp.MainMenuStartup.LastErrorMessage <> "" Then
            ' Carico la form come oggetto modale.
            My.Forms.AssignDeviceForm.ShowDialog(My.Forms.MainMenuForm)

            ' Visualizzo uno degli USER salvati.
            LoadProfile()
        End If

        Me.Enabled = True

    End Sub
	
    Private Sub ExportProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExportProfile.Click

        Dim _ProfileName_Change_Str As String = ListaNomi.Text
        _ProfileName_Change_Str = UCase(Trim(LandaVik.StringModule.PULISCI_STRINGA(_ProfileName_Change_Str, False, False)))
        If _ProfileName_Change_Str = "" Then
            Exit Sub
        End If

        ' Passes the cleaned profile name, an empty string and False to the main startup module's
        ' export routine.
        EcuMainMenuApp.MainMenuStartup.LoadProfileAndDevices(_ProfileName_Change_Str, "", False)

        Me.Enabled = True

    End Sub

    Private Sub RenameProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RenameProfile.Click

        RenameSelectedProfile(Me, ListaNomi)
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Prompts until IsValidProfileName accepts the name. An empty answer or Cancel abandons the
    ''' prompt. CreateProfile does not refuse an existing name; it makes that profile active.
    ''' </summary>
    Private Sub NewProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NewProfile.Click

        Dim User_Canceled As Boolean
        Dim Name_STR As String = ""

        Dim OptionKey_Str_Array() As String = {}

        Do
            Name_STR = UCase(Trim(IxneLor.FormAndControlModule.Gestione_InputBox(My.Forms.MainMenuForm, My.Application.Info.Title, TelvaVik.MenuItemHelper.MenuData, TelvaVik.MenuItemHelper.FallbackMenuData, EcuMainMenuApp.MainMenuStartup.LanguageCode, 1, OptionKey_Str_Array, "", "", User_Canceled, False)))
            If Name_STR = "" Or User_Canceled = True Then Exit Sub
        Loop While UserProfiles.ProfileManagement.IsValidProfileName(Name_STR) = False


        CreateProfile(Name_STR)

    End Sub

    Private Sub ListaDeviceCtrl_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ListaDeviceCtrl.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Greys the import button while a process identified by the window name
    ''' "TELLARODN_DEVICELIST_MSG_MANAGER" exists, and restores the saved colour otherwise. The
    ''' colour is assigned only when it differs from the current one.
    ''' </summary>
    Private Sub TimerDeviceIsOn_Tick(sender As Object, e As EventArgs) Handles TimerDeviceIsOn.Tick


        Dim _isRun_bln As Boolean = GallaNor.ProcessAndWindowModule.ProcessDefinedByWindowNameExists("TELLARODN_DEVICELIST_MSG_MANAGER")


        If _isRun_bln = True Then
            If Me.Importprofile.ForeColor <> System.Drawing.Color.Gray Then
                Me.Importprofile.ForeColor = System.Drawing.Color.Gray
            End If
        Else
            If Me.Importprofile.ForeColor <> _ImportProfile_clr Then
                Me.Importprofile.ForeColor = _ImportProfile_clr
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves the selected row's ID as the ConversionFormula/GroupID setting for the profile shown
    ''' in the list. SelectedValue is converted to Integer by late binding, which is allowed because
    ''' Option Strict is Off.
    ''' </summary>
    Private Sub ConversionFormulas_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim CP1_UI_USER_ACCOUNT_NAME_STR As String = Trim(UCase(ListaNomi.Text))
        Dim _value_int As Integer = ConversionFormulas.SelectedValue

        EcuMainMenuApp.MainMenuStartup.DevicesXmlStore.Salva_Settaggi(EcuMainMenuApp.MainMenuStartup.DeviceManagementService, EcuMainMenuApp.MainMenuStartup.AlterDeviceMode, CP1_UI_USER_ACCOUNT_NAME_STR, "ConversionFormula", "GroupID", Convert.ToString(_value_int))

    End Sub

    ''' <summary>
    ''' The form stays disabled while EditXipFiles runs, so no other profile action can start
    ''' meanwhile.
    ''' </summary>
    Private Sub ModifyXIPfile_Click(sender As Object, e As EventArgs) Handles ModifyXIPfile.Click
        Me.Enabled = False

        UserProfiles.ProfileManagement.EditXipFiles()

        ' Aperto il tutto posso modificare lo stato.
        Me.Enabled = True
    End Sub

End Class
End Namespace
