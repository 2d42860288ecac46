Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports TorriRix
Imports LandaVik
Imports GallaNor
Imports ECTDbClassLibrary
Imports ValnoTix
Imports TALDARIO
Imports DevComponents.AdvTree
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface

Namespace IxdeLio
Public Module Generico
    Public FrmELFSymbolsCheckInstance As FrmELFSymbolsCheck

    Public Const FrmELFSymbolsCheck_Structured_Colonna_VAR_Used = "Used"
    Public Const FrmELFSymbolsCheck_Structured_Colonna_VAR_name = "FactoryName"
    Public Const FrmELFSymbolsCheck_Structured_Colonna_VAR_address = "Address"
    Public Const FrmELFSymbolsCheck_Structured_Colonna_VAR_size = "NByte"
    Public Const FrmELFSymbolsCheck_Structured_Colonna_VAR_ArrayElementsCount = "arrayelementscount"
    Public Const FrmELFSymbolsCheck_Structured_Colonna_VAR_ELFVarType = "ELFVarType"
    Public Const FrmELFSymbolsCheck_Structured_Colonna_VAR_lastElement = "lastElement"
    Public SharedVars As New IxdeLioSharedVariablesClass

    Public extern_shared_DeviceIndex_To_Load As Int32 = -1
    Public extern_shared_DeviceIndex_To_Export1252 As Int32 = -1
    Public elfo As ECTDbClassLibrary.ElfClass
    Public extern_debugfile_parameter As Boolean
    Public mWindowMessagingClass As ClsWindowMessaging

    Public ApplicationLevelSettingsObj As ECTGPSettings

    'MANAGER DEL DATABASE SERVER
    Public MyRemoteDatabaseManagementStartStopObj As RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass

    'MANAGER del 32AGENT
    Public MyRemote32AgentStartStopObj As Remotable32AgentStartStop.Remotable32AgentStartStopClass

    Public contextMenuTableAsDictionary As Dictionary(Of String, String)

    ''' <summary>
    ''' Call this only after the form has loaded, and only for forms. KeyPreview lets the form see
    ''' keys such as ESC before its controls do.
    ''' </summary>
    Public Sub Traduzione_Form_e_Settaggio_Properties_Generali_Form(ByRef frm As Form, NomeForm As String)
        ' viene chiamata dopo il caricamento del FORM


        ' Richiamo l'istruzione per la traduzione dei messaggio e dei controlli contenuti nel Form oppure nell'UserControl
        IxneLor.FormAndControlModule.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, frm, NomeForm, True)

        'SOLO PER I FORM
        ' ATTENZIONE QUESTE ISTRUZIONI NON VANNO MESSE NELLO USER CONTROL
        ' Questo serve per pgmmare la gestione ESC per uscire dal form.
        frm.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Fills slots 0 and 1, then shrinks the array to exactly two entries. Language indexes used to
    ''' read names must be 0 or 1.
    ''' </summary>
    Public Sub SetLanguagesArray()
        'Memorizza in un array le stringhe corrispondenti al Nome delle Lingue
        SharedVars.LanguageNames(CLng(0)) = "Italiano"
        SharedVars.LanguageNames(CLng(1)) = "English"
        System.Array.Resize(SharedVars.LanguageNames, 2)
    End Sub


    ''' <summary>
    ''' -1 means read the registry default, falling back to 0 on any read error. Any other value is
    ''' used as given. The code is "L" plus the number: Str(1) gives " 1", so the result is "L1".
    ''' </summary>
    Public Sub IndividuaLingua(Optional numero_lingua_data As Int32 = -1)
        If numero_lingua_data = -1 Then
            Try
                SharedVars.extern_Selected_Language = GetECTClientSettingRegistryValue(False, "Default Language", 0)
            Catch
                SharedVars.extern_Selected_Language = 0
            End Try
            ' altrimenti legge la lingua selezionata nel data e la carica

        Else
            SharedVars.extern_Selected_Language = numero_lingua_data
        End If

        SharedVars.Extern_LinguaSel = "L" & Trim(Str(SharedVars.extern_Selected_Language))

        SharedVars.extern_UltimoIndicelingua = 1


        ' Gestione errori
        If SharedVars.extern_UltimoIndicelingua < 1 Then
            SharedVars.extern_UltimoIndicelingua = 1
        End If

    End Sub

    ''' <summary>
    ''' Picks the user profile folder under the data directory's USER folder. If USER is missing, it
    ''' creates DEFAULT.USR first. Every branch writes the chosen name back to the registry.
    ''' </summary>
    Public Sub Setta_user()
        ' inserimento routine per settare automaticamente la verisone
        Dim DefaultValue As String
        Dim PathUsername As String

        Try
            ' If the registry read fails, DEFAULT is stored so the next start finds a value.
            DefaultValue = GetECTClientSettingRegistryValue(False, "UserName", "DEFAULT")
        Catch ex As System.Exception
            DefaultValue = "DEFAULT"
            SetECTClientSettingRegistryValue("UserName", DefaultValue)
        End Try

        ' For example, "DEFAULT" gives <data>\USER\DEFAULT.USR.
        PathUsername = Folders.GET_Directory_Data_ECT("") & "\USER\" & DefaultValue & ".USR"

        ' qua devo settare il direttorio
        If DefaultValue <> "" And Not Directory.Exists(PathUsername) = False Then

            SharedVars.extern_UserName = DefaultValue

            ' qua devo correggere il path del UserName cioè se c'è " " oppure "/" oppure ":" lo devo trasformare in "_"
            CommonModuleAC.CorreggiUserName(SharedVars.extern_UserName)
            ' devo mettere il valore della tabella Local Machine dentro la variabile

            SetECTClientSettingRegistryValue("UserName", SharedVars.extern_UserName)
        Else
            If Not Directory.Exists(Folders.GET_Directory_Data_ECT("") & "\USER\") Then
                ' crea il directory
                Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") & "\USER\")
                Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")

                SharedVars.extern_UserName = "DEFAULT"
                CommonModuleAC.CorreggiUserName(SharedVars.extern_UserName)
                ' seleziona il default e lo carica

                ' devo mettere il valore della tabella Local Machine dentro la variabile
                SetECTClientSettingRegistryValue("UserName", SharedVars.extern_UserName)
            Else
                If Directory.GetDirectories(Folders.GET_Directory_Data_ECT("") & "\USER\", "*.USR").Length = 0 Then
                    ' qua devo settare il default e caricarlo
                    If Not Directory.Exists(Folders.GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR") Then
                        Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")
                    End If

                    ' This branch stores the name with its .USR suffix, while the branch above
                    ' stores plain DEFAULT.
                    SharedVars.extern_UserName = "DEFAULT.USR"
                    CommonModuleAC.CorreggiUserName(SharedVars.extern_UserName)
                    SetECTClientSettingRegistryValue("UserName", SharedVars.extern_UserName)

                Else
                    ' Dir returns only the first matching name, upper-cased here.
                    DefaultValue = UCase(Dir(Folders.GET_Directory_Data_ECT("") & "\USER\" & "\*.USR", FileAttribute.Directory))
                    'qua devo cercare il primo che trovo e caricarlo
                    SharedVars.extern_UserName = DefaultValue
                    CommonModuleAC.CorreggiUserName(SharedVars.extern_UserName)
                    ' devo mettere il valore della tabella Local Machine dentro la variabile
                    SetECTClientSettingRegistryValue("UserName", SharedVars.extern_UserName)
                End If
            End If
        End If
    End Sub

    Public Sub AlertOk(ownercontrol As Control, messaggio As String)
        TelvaVik.UIAlertUtilities.SuperNonBlockingWarningMessage(ownercontrol, messaggio, Color.Yellow, 0)
    End Sub


    ''' <summary>
    ''' Labels, TableLayoutPanels, GroupBoxes and Panels, including their subclasses, keep their own
    ''' Enabled state. Their children are still reached by the recursion and set one by one.
    ''' </summary>
    Public Sub SetEnabligOfAllDescendantControls(ByVal container As Control, ByVal enablingParam As Boolean)
        ' funzione che setta enabling per ogni controllo contenuto in un gruppo o container
        For Each ctl As Control In container.Controls

            If Not TypeOf ctl Is Label AndAlso
               Not TypeOf ctl Is TableLayoutPanel AndAlso
             Not TypeOf ctl Is GroupBox AndAlso
              Not TypeOf ctl Is Panel Then
                ctl.Enabled = enablingParam

            End If
            If ctl.HasChildren Then
                ' Recursive callback to process child controls
                SetEnabligOfAllDescendantControls(ctl, enablingParam)
            End If
        Next
    End Sub

    Public Sub ReloadFormPositionSizeState(forma As Form)
        Try
            Dim sstringa As String
            sstringa = GetECTClientSettingRegistryValue(False, "IxdeLioCoordinates", "")
            ' The expected format is "x,y,width,height,state", for example "100,50,800,600,0". Any
            ' other field count leaves the form unchanged. Non-numeric fields throw on conversion
            ' and are only logged.
            Dim aString As String() = sstringa.Split(",")
            If aString.Length = 5 Then
                ' Field 4 is a FormWindowState value: 0 Normal, 1 Minimized, 2 Maximized.
                forma.WindowState = aString(4)
                forma.Location = New Point(aString(0), aString(1))
                forma.Size = New Size(aString(2), aString(3))
            End If
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try

    End Sub

End Module
 End Namespace
