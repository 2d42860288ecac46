Imports GallaNor
Imports LandaVik
Imports hMt90rerO9e4DGddxWvK
Namespace MelriZa.Licensing
''' <summary>
''' These unlock flags are module-level and shared by the whole application.
''' </summary>
Module LicenseModule
#Region "Lock mediante software"
    ''' <summary>
    ''' quando questa funzione va a buon fine, il software è stato sbloccato
    ''' </summary>
    Public IsAuthorized As Boolean
    Public IsTrialMode As Boolean
    Public w_CataCarboneESEGUITO_con_successo As Boolean
    Public ECTAlphaPassword As String
    Sub ResetActivationCode()                                 'inizializia le variabili
        ECTAlphaPassword = ""
    End Sub

    ''' <summary>
    ''' controlla se la stringa passata corrisponde allo sblocco (RK) o disblocco (RK2)
    ''' </summary>
    ''' <param name="Ric"></param>
    Public Function IsActivationCodeValid(ByVal Ric As String) As Boolean
        ' The code is compared with the first 100 bytes of Cooler() read as ASCII and passed
        ' through PULISCI_STRINGA. Cooler() must return at least 100 bytes, and the match is exact
        ' and case-sensitive.
        Dim stringaIngresso() As Byte = Cooler()
        Dim StringaSHA As String = System.Text.Encoding.ASCII.GetString(stringaIngresso, 0, 100)
        Dim controllo As String = PULISCI_STRINGA(StringaSHA, False, False)
        If Ric = controllo Then
            Return True
        End If
        Return False
    End Function

    Public Sub GrantAccess()
        IsAuthorized = True
        w_CataCarboneESEGUITO_con_successo = True
    End Sub

    ''' <summary>
    ''' restituisce il numero di tentativi che lo strumnento effettua prima di segnalare all'utente il codice errato
    ''' </summary>
    Public Function Retry_ECTalpha() As Integer
        Return 3
    End Function

    ''' <summary>
    ''' LoadPermissions calls this before reading the device, so the device bits then override it.
    ''' </summary>
    Public Sub SetLockOk()
        ManageAuthorizations.SD_ManagerLog = True
    End Sub
#End Region

End Module
End Namespace
