Imports Microsoft.Win32

Public Module RegistryUtilityModule


    Public Function GetKey32(ByVal keypath As String, ByVal writable As Boolean) As RegistryKey
        'This function sets us up to read the Windows Registry in 64-bit environments. This way we will be using the same registry region as
        '32.bit applications so that we will be working with the proper registry zone in 32.bit Windows Applications.

        'The subroutine requires a key-path and a boolean value ad input.
        'The key path will be a complete registry path with the main key name in the start.
        'The boolean tell if we want to have write render of the Registry.

        Dim actk As RegistryKey
        ' Only these three hives are recognized, and the prefix must include the trailing
        ' backslash, so a bare hive name or any other root returns Nothing. The Registry32 view
        ' makes a 64-bit process see the same keys as a 32-bit one.
        If keypath.ToUpper.StartsWith("HKEY_LOCAL_MACHINE\") Then
            keypath = keypath.Substring("HKEY_LOCAL_MACHINE\".Length)
            ' Any exception, such as denied access, is swallowed, so callers see Nothing whether
            ' the key is missing or just unreadable.
            Try
                'We are opening the subkey from the Regustry.LocalMachine's key group. It's different from the simple OpenSubkey function since
                'it requires a RegistryView entry, needed to setup the way that we will read the Registry in a 64.bit Windows system.
                actk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(keypath, writable)
            Catch
                actk = Nothing
            End Try
        ElseIf keypath.ToUpper.StartsWith("HKEY_CURRENT_USER\") Then
            keypath = keypath.Substring("HKEY_CURRENT_USER\".Length)
            Try
                'We are opening the subkey from the Regustry.CurrentUsers's key group. It's different from the simple OpenSubkey function since
                'it requires a RegistryView entry, needed to setup the way that we will read the Registry in a 64.bit Windows system.
                actk = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(keypath, writable)
            Catch
                actk = Nothing
            End Try
        ElseIf keypath.ToUpper.StartsWith("HKEY_CLASSES_ROOT\") Then
            keypath = keypath.Substring("HKEY_CLASSES_ROOT\".Length)
            Try
                'We are opening the subkey from the Registry.ClassesRoot's key group. It's different from the simple OpenSubkey function since
                'it requires a RegistryView entry, needed to setup the way that we will read the Registry in a 64.bit Windows system.
                actk = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32).OpenSubKey(keypath, writable)
            Catch
                actk = Nothing
            End Try
        Else
            'Case in which the keypath is not defining a root key of the Windows Registry on this Computer

            actk = Nothing
        End If

        ' The caller owns the returned key and must check it for Nothing before use.
        Return actk

    End Function


    Public Function CreateSubKey32(ByVal keypath As String) As RegistryKey
        'This function sets us up to read the Windows Registry in 64-bit environments. This way we will be using the same registry region as
        '32.bit applications so that we will be working with the proper registry zone in 32.bit Windows Applications.
        Dim actk As RegistryKey = Nothing

        ' CreateSubKey opens the key writable if it already exists. The result is Nothing for an
        ' unknown root or when creation throws.
        If keypath.ToUpper.StartsWith("HKEY_LOCAL_MACHINE\") Then
            keypath = keypath.Substring("HKEY_LOCAL_MACHINE\".Length)
            Try
                actk = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(keypath)
            Catch
            End Try
        ElseIf keypath.ToUpper.StartsWith("HKEY_CURRENT_USER\") Then
            keypath = keypath.Substring("HKEY_CURRENT_USER\".Length)
            Try
                actk = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).CreateSubKey(keypath)
            Catch
            End Try
        ElseIf keypath.ToUpper.StartsWith("HKEY_CLASSES_ROOT\") Then
            keypath = keypath.Substring("HKEY_CLASSES_ROOT\".Length)
            Try
                actk = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32).CreateSubKey(keypath)
            Catch
            End Try

        End If
        Return actk
    End Function


    Public Function RegistryKeyExists(ByVal keyname As String) As Boolean
        'This function checks that a registry key is existing in the Windows registry. It calls the Function GetKey32 from the same module.

        Dim regkey As RegistryKey = GetKey32(keyname, False)
        If regkey IsNot Nothing Then regkey.Close()

        Return (regkey IsNot Nothing)

    End Function


    Public Function RegistryValueExists(ByVal keyname As String, ByVal valuename As String) As Boolean
        'This function checks that a registry value is existing into a certain key of the Windows registry. It calls the Function GetKey32 from the
        'same module.

        Dim actk As RegistryKey
        Dim valore As Boolean = False
        actk = GetKey32(keyname, False)

        If Not IsNothing(actk) Then
            ' Array.IndexOf compares names with String.Equals, so the name must match exactly as
            ' GetValueNames returns it.
            valore = (Array.IndexOf(actk.GetValueNames, valuename) > -1)
            actk.Close()
        End If
        Return valore

    End Function


    Public Function GetValue(ByVal KeyFullName As String, ByVal ValueName As String, Optional ByVal Defaultvalue As Object = Nothing) As Object
        'This function returns the value of a certain registry value. It requires 3 input values: the full path of the key containing the value, the name of the value
        'and a default value that will be returned if the value is missing in the registry path specified.

        If Not IsNothing(GetKey32(KeyFullName, False)) Then
            ' Defaultvalue is returned only when the key exists but the value is absent. A missing
            ' key gives Nothing, not Defaultvalue.
            Return GetKey32(KeyFullName, False).GetValue(ValueName, Defaultvalue)
        Else
            Return Nothing
        End If

    End Function


    Public Sub SetValue(ByVal KeyFullName As String, ByVal ValueName As String, ByVal Value As Object)
        'This function inserts a certain registry value for a certain key.

        Dim regkey As RegistryKey = GetKey32(KeyFullName, True)
        ' A missing key is created on the fly. Any failure to open, create or write leaves the
        ' registry unchanged without notice.
        If regkey Is Nothing Then regkey = CreateSubKey32(KeyFullName)

        If Not regkey Is Nothing Then
            Try
                regkey.SetValue(ValueName, Value)


            Catch
            End Try
            regkey.Close()
        End If
    End Sub


    Public Sub DeleteValue(ByVal KeyFullName As String, ByVal ValueName As String)
        'This function deletes a certain registry value from a certain key.

        Dim regkey As RegistryKey = GetKey32(KeyFullName, True)

        If Not regkey Is Nothing Then
            Try
                ' A value that does not exist makes DeleteValue throw, and that exception is
                ' swallowed here.
                regkey.DeleteValue(ValueName)


            Catch
            End Try
        End If
    End Sub


    Public Function ECTClientRegistrySubKeys(ByVal rootkeyname As String) As List(Of String)
        'This function returns a list of strings consisting in the ECUCommClient key set name for the chosen ECU path.
        'The input value rootkeyname is the Ecu Path family.

        Dim regkey As RegistryKey
        Dim list1 As New List(Of String)

        ' rootkeyname is appended with no separator, so it must start with a backslash. If the
        ' per-user key exists it wins entirely, even with no subkeys, and machine-wide subkeys are
        ' not merged in. With neither key the list is empty.
        regkey = GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient" + rootkeyname, False)
        If regkey Is Nothing Then regkey = GetKey32("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient" + rootkeyname, False)

        If regkey IsNot Nothing Then
            list1 = regkey.GetSubKeyNames.ToList
            regkey.Close()


        End If

        Return list1

    End Function


    Public Function GetPseudoProgrammerRegistryValue(ByVal Elemento As String) As String
        'This function returns the value of a certain ECUCommClientProg value from the Registry Database.

        Try
            ' A missing key raises NullReferenceException, which is caught and turns into "". Only
            ' the machine-wide hive is read.
            Return GetKey32("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommProg", False).GetValue(Elemento, "")
        Catch ex As Exception
            Return ""
        End Try
    End Function


    Public Function GetEcuComServerRegistryValue(ByVal Elemento As String) As String
        'This function returns the value of a certain ECUCommServer value from the Registry Database.

        Try
            Return GetKey32("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommServer", False).GetValue(Elemento, "")
        Catch ex As Exception
            Return ""
        End Try
    End Function


    Public Function GetECTClientSettingRegistryValue(ByVal ValueIsReadOnly As Boolean, ByVal ValueName As String, Optional ByVal Defaultvalue As Object = Nothing) As Object
        'This function returns the value for a certain ECUCommClient DWORD value from the Registry Database.
        'If there is a write ACL on ECUCommClient Registry Hive, and the function will write in the CurrentUser ECUCommClient ECTSetting key if the value is
        'corresponding to a stored sub-value into the LocalMachineHive. The Function will look into the CurrentUser Hive first anyway.

        If Not ValueIsReadOnly And RegistryValueExists("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", ValueName) Then
            ' Lookup order is per-user, then machine-wide, then Defaultvalue. When ValueIsReadOnly
            ' is True the per-user copy is ignored, so the machine-wide value always wins.
            Return GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", False).GetValue(ValueName, Defaultvalue)
        ElseIf RegistryValueExists("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", ValueName) Then
            Dim RegBuffer As Object = GetKey32("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", False).GetValue(ValueName, Defaultvalue)
            If Not ValueIsReadOnly Then
                ' The machine-wide value is copied into the per-user key, so later reads hit the
                ' first branch.
                If RegBuffer IsNot Nothing Then SetECTClientSettingRegistryValue(ValueName, RegBuffer)
            Else
                If RegistryValueExists("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", ValueName) Then
                    ' In read-only mode a stale per-user override is removed so it cannot shadow
                    ' the machine-wide value later.
                    DeleteValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", ValueName)
                End If
            End If
            Return RegBuffer
        Else
            ' The default is saved to the per-user key, so the next call finds it there. A Nothing
            ' default is never written.
            If Not ValueIsReadOnly And Defaultvalue IsNot Nothing Then SetECTClientSettingRegistryValue(ValueName, Defaultvalue)
            Return Defaultvalue
        End If

    End Function


    Public Function SetECTClientSettingRegistryValue(ByVal ValueName As String, ByVal Value As Object) As Boolean
        'This function insert the value for a certain ECUCommClient DWORD value in the Registry Database, inside the ECTSetting folder for the 
        'CurrentUser hive. Of course it requires that the User has the permission to edit the Register in the CurrentUser place.
        'Through the Function GetKey32 we are opening the Windows Registry considering the OS we are running on (32-bit or 64-bit).

        Dim RegSubKey As RegistryKey

        ' This is the only setter that creates ECTSettings when it is missing. Returns True only
        ' when the value was actually written.
        RegSubKey = GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", True)

        If RegSubKey Is Nothing Then
            'In this way, if the ECUComm registry already exists, we have the proper User permissions so that
            'we can set the requested value. In case the ECTSettings key is not present into the Software\PelreRen Srl\ECUCommClient
            'branch of the current user, we try to create it here.
            'If it cannot be created, the most probable reason is that the Admin wanted to set the ECUCommClient ECTSettings value to a fixed setting on all users.

            RegSubKey = Registry.CurrentUser.CreateSubKey(Replace("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient", "HKEY_CURRENT_USER\", "") + "\ECTSettings")
            If RegSubKey Is Nothing Then
                'We had no success in creating the ECTSettings subkey inside the Software\PelreRen Srl\ECUCommClient branch of the current user.
                'This means that the user account is not having write permission for the registry hives in the CurrentUser region. In this case, we will
                'not update the registry value and will let the software follow the settings the admin has setup in hte LocalMachine Region.

                Return False

            End If
        End If
        RegSubKey.Close()

        If Not Value Is Nothing Then
            Try
                'It writes the registry value into the Software\PelreRen Srl\ECUCommClient\ECTSettings
                'registry branch of the user's account.
                RegSubKey = GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", True)
                RegSubKey.SetValue(ValueName, Value)
                Return True

            Catch ex As Exception
                'This is the case in which the user account is not allowed to set the value into the registry branch HKEY_CURRENT_USER
                'This is not representing an issue, since the value is going to follow the LocalMachine
                'registry hive settings.

                Return False
            Finally
                If RegSubKey IsNot Nothing Then RegSubKey.Close()
            End Try

        Else
            ' A Nothing value is never written and is reported as False.
            Return False

        End If

    End Function


    Public Function GetECTClientSettingSubKeyRegistryValue(ByVal SubKeyName As String, ByVal ValueName As String, Optional ByVal Defaultvalue As Object = Nothing) As Object
        'This function returns the value for a certain ECUCommClient DWORD value into a SUBKEY from the ECUCommClient ECTSetting Key, from the Registry Database.
        'It is suggested to use this function with the local machine registy hives to setup multi-user value for a certain DWORD.
        'This is useful for some specific device communication systems which requires some different values but for some standard specific settings.
        'If there value is not present in the CurrentUser Software\PelreRen Srl\ECUCommClient, then we are looking in the LocalMachine hive for it
        'and the value will be returned after copying in the CurrentUser hive.

        Dim Result As Object = Nothing
        Dim regbasekey As String = "HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient"
        ' Machine-wide values are used only when the per-user subkey is missing and the
        ' machine-wide one exists. Otherwise the per-user hive is read.
        If Not RegistryKeyExists("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings\" + SubKeyName) And RegistryKeyExists("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings\" + SubKeyName) Then
            regbasekey = "HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient"
        End If

        ' The base key is opened writable only in the per-user hive. If that open fails,
        ' Result stays Nothing rather than Defaultvalue.
        Dim regsinglekey As RegistryKey = GetKey32(regbasekey + "\ECTSettings", regbasekey.StartsWith("HKEY_CURRENT_USER\"))
        If regsinglekey IsNot Nothing Then
            Dim KeyTeppe As RegistryKey = regsinglekey.OpenSubKey(SubKeyName, False)
            If KeyTeppe Is Nothing Then
                ' A missing subkey is created before reading, so the GetKey32 call below finds it.
                KeyTeppe = regsinglekey.CreateSubKey(SubKeyName)
            End If
            If KeyTeppe IsNot Nothing Then KeyTeppe.Close()
            regsinglekey.Close()
            Dim ReadKey As RegistryKey = GetKey32(regbasekey + "\ECTSettings\" + SubKeyName, False)
            Result = ReadKey.GetValue(ValueName, Defaultvalue)
            ReadKey.Close()

            If regbasekey = "HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient" AndAlso Result IsNot Nothing Then
                ' A value read from the machine-wide hive is copied into the per-user hive, so
                ' later reads take the per-user branch.
                SetECTClientSettingSubKeyRegistryValue(SubKeyName, ValueName, Result) 'Solo se legge da Local Machine
            End If
        End If

        Return Result

    End Function
    Public Sub SetECTClientSettingSubKeyRegistryValue(ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object)
        'This function insert the value for a certain ECUCommClient DWORD value into a SUBKEY from the ECUCommClient ECTSetting Key, inside the Registry Database.
        'It the SUBKEY in input is not present in the CurrentUser ECTSettings key, it will be created. (the CurrentUser hive is the only one
        'that's writiable for a non-admin user account.
        'Through the Function GetKey32 we are opening the Windows Registry considering the OS we are running on (32-bit or 64-bit).
        Dim regsinglekey As RegistryKey = GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", True)
        If regsinglekey IsNot Nothing Then
            Dim KeyTeppe As RegistryKey = regsinglekey.OpenSubKey(SubKeyName, True)
            If KeyTeppe Is Nothing Then
                KeyTeppe = regsinglekey.CreateSubKey(SubKeyName)
            End If
            If KeyTeppe IsNot Nothing Then KeyTeppe.Close()
            regsinglekey.Close()

            Dim WriteKey As RegistryKey = GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings\" + SubKeyName, True)
            WriteKey.SetValue(ValueName, Value)
            WriteKey.Close()
        End If
    End Sub

    Public Sub SetECTClientSubKeyRegistryValue(ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object)
        'This function insert the value for a certain ECUCommClient REG_DWORD value into a SUBKEY from the ECUCommClient Key, inside the Registry Database.
        'It the SUBKEY in input is not present in the CurrentUser hive, it will be created. (the CurrentUser hive is the only one
        'that's writiable for a non-admin user account. Usually we set GUI/Appearance Submeny in input when we need to store UserSetting setup
        'for a certain GUI element. The input values for a certain subkey in case of GUI/Appearance Submenu are: GridRow1Height, GridRow2Height, GridRow3Height
        'Through the Function GetKey32 we are opening the Windows Registry considering the OS we are running on (32-bit or 64-bit).
        Dim regsinglekey As RegistryKey = GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient", True)
        If regsinglekey IsNot Nothing Then
            Dim KeyTeppe As RegistryKey = regsinglekey.OpenSubKey(SubKeyName, True)
            If KeyTeppe Is Nothing Then
                ' CreateSubKey accepts a nested path such as GUI\Appearance and creates every
                ' missing level.
                regsinglekey.CreateSubKey(SubKeyName)
            End If
            regsinglekey.Close()

            GetKey32("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\" + SubKeyName, True).SetValue(ValueName, Value)
        End If
    End Sub


    Public Function CaricaIPClientDaRegistro(ByVal ForcedIP As String) As String
        'This function returns the IP of the ECUCommServer to be addressed from the ECUCommClient into a certain ECU Path

        If String.IsNullOrEmpty(ForcedIP) Then
            'Non abbiamo un Address forzato, per cui cerchiamolo da registro
            Return GetECTClientSettingRegistryValue(False, "IP", "127.0.0.1")
        Else
            'Abbiamo la forzatura dell'indirizzo IP per la comunicazione con l'ECUCommServer. Questo tipo di soluzione è utilizzata, ad esempio,
            'Nell'ambito dell'ECOScan, dove tale settaggio è definito nel file di progetto
            Return ForcedIP
        End If
    End Function


    Public Sub SalvaIPClientInRegistro(ByVal VALORE As String)
        '*** Aggiornare la stringa IP nella sottochiave del registro preposta
        SetECTClientSettingRegistryValue("IP", VALORE)
    End Sub
    Public Function CaricaIP2ClientDaRegistro() As String
        Return GetECTClientSettingRegistryValue(False, "IP2", "127.0.0.1")
    End Function

    Public Sub SalvaIP2ClientInRegistro(ByVal VALORE As String)
        '*** Aggiornare la stringa IP nella sottochiave del registro preposta
        SetECTClientSettingRegistryValue("IP2", VALORE)
    End Sub

    Public Function CaricaSettaggioGenericoDaRegistro(ByVal stringadona As String) As String
        'Funzione che può restituire un qualsiasi settaggio
        Dim ROOT As Long
        ROOT = -1
        Dim VALORECARICATO As String
        Dim INFO1 As String = ""
        Dim NOMEVALORE As String = ""
        VALORECARICATO = ""
        Dim stringadiscansione() As String

        stringadiscansione = Split(stringadona, "\")
        ' The input must be Root\Key\...\ValueName with at least two backslashes. Anything shorter
        ' shows the message box and returns "".
        If UBound(stringadiscansione) >= 2 Then
            Dim RADICE As String = stringadiscansione(0)
            NOMEVALORE = stringadiscansione(UBound(stringadiscansione))

            ' For HKEY_CURRENT_USER\Software\App\IP (33 chars), the start is 17 + 2 = 19 and the
            ' length is 33 - 17 - 2 - 2 = 12. That gives Software\App, the text between the root
            ' and the value name.
            INFO1 = Mid(stringadona, Len(RADICE) + 2, Len(stringadona) - Len(RADICE) - Len(NOMEVALORE) - 2)
            Try
                ' A missing key or value, or one that cannot convert to String, ends up as "".
                VALORECARICATO = GetKey32(RADICE + "\" + INFO1, False).GetValue(NOMEVALORE, "")
            Catch
                VALORECARICATO = ""
            End Try
        Else
            ' ROOT is always -1 at this point.
            MsgBox("Error while trying to read the registry value" + ControlChars.CrLf + "Root:   " & ROOT & ControlChars.CrLf + "Key:    " + INFO1 + ControlChars.CrLf + "Name:   " + NOMEVALORE)
        End If

        Return VALORECARICATO

    End Function

    Public Function GetDefaultBrowser() As String
        Dim browser As String = String.Empty
        Dim key As RegistryKey = Nothing
        Try
            ' Registry.ClassesRoot uses the process's default view, not Registry32. A missing key
            ' throws out of this function after Finally closes nothing.
            key = Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)

            'trim off quotes
            browser = key.GetValue(Nothing).ToString().ToLower().Replace("""", "")
            If Not browser.EndsWith("exe") Then
                'get rid of everything after the ".exe"
                browser = browser.Substring(0, browser.LastIndexOf(".exe") + 4)
            End If
        Finally
            If key IsNot Nothing Then
                key.Close()
            End If
        End Try

        Return browser
    End Function

End Module
