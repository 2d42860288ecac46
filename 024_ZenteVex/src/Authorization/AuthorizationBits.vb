' Rebuilds the module's public feature flags from scratch each time LoadAuthorization runs. It
' clears them all, applies the defaults from MainFormState.EnableAuthorizedFeatures, and then
' overwrites them from a reply buffer. That last step runs only in online mode, with a connected
' first server node whose SCO_LeggiAutorizzazioni call succeeds. forceReload is passed unchanged
' to SCO_LeggiAutorizzazioni, and callers such as MainFormState.ResetAuthorization reload before
' refreshing anything that shows the flags.
Imports ECTDbClassLibrary.JalvaNo
Imports RemoteDeviceManagementInterface
Imports GallaNor.MessageModule
Imports GallaNor.MathModule
Imports GallaNor.CryptographyModule
Imports LandaVik.StringModule
Imports AppStartup

Namespace Authorization
Module AuthorizationBits
    Public ConnectionState As Integer

    Public FeaturePrinting As Boolean
    Public FeatureExport As Boolean
    Public FeatureImport As Boolean
    Public FeatureReports As Boolean
    Public FeatureExtended As Boolean
    Public FeatureSettings As Boolean
    Public FeatureUsers As Boolean
    Public FeatureDiagnostics As Boolean
    Public FeatureAdvanced As Boolean
    Public FeatureLicensed As Boolean
    Public FeatureRemote As Boolean

    ''' <summary>
    ''' Without online mode, a connection or a successful read, the result is exactly the
    ''' EnableAuthorizedFeatures defaults: eight flags True, and FeatureExtended, FeatureAdvanced
    ''' and FeatureLicensed False.
    ''' </summary>
    Public Sub LoadAuthorization(forceReload As Boolean)
        FeatureLicensed = False
        FeaturePrinting = False
        FeatureExport = False
        FeatureImport = False
        FeatureReports = False
        FeatureExtended = False
        FeatureSettings = False
        FeatureUsers = False
        FeatureDiagnostics = False
        FeatureAdvanced = False
        FeatureRemote = False

        ' Must follow the clearing block, or its True values would be wiped.
        AppStartup.MainFormState.EnableAuthorizedFeatures()

        If EcuInterfaceControl.MainFormHelper.IsOnlineMode = True Then
            Dim i As Short
            Dim nbit As Byte
            ' Risposta(31) gives indexes 0 to 31; the highest one read below is Risposta(13).
            Dim Risposta(31) As Byte
            If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer() = True Then
                If AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_LeggiAutorizzazioni(Risposta, forceReload) = True Then
                    ' Each test reads Risposta(i + 1), not Risposta(i), so i = 3 with nbit 0
                    ' inspects Risposta(4) at position 0; a result of 1 sets the flag, anything
                    ' else clears it.
                    i = 3
                    nbit = 0
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeaturePrinting = True
                    Else
                        FeaturePrinting = False
                    End If
                    i = 4
                    ' A 1 at position 7 of Risposta(5) only forces FeaturePrinting True; a 0 keeps
                    ' the value decided from Risposta(4).
                    nbit = 7
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeaturePrinting = True
                    End If

                    i = 5
                    nbit = 0
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureExport = True
                    Else
                        FeatureExport = False
                    End If
                    nbit = 1
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureImport = True
                    Else
                        FeatureImport = False
                    End If
                    nbit = 2
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureReports = True
                    Else
                        FeatureReports = False
                    End If
                    i = 6
                    ' Position 7 of Risposta(7) grants export, import and reports together,
                    ' overriding any False set from Risposta(6), and it is the only way
                    ' FeatureExtended becomes True.
                    nbit = 7
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureExport = True
                        FeatureImport = True
                        FeatureReports = True
                        FeatureExtended = True
                    End If

                    i = 7

                    nbit = 0
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureSettings = True
                    Else
                        FeatureSettings = False
                    End If
                    nbit = 1
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureUsers = True
                    Else
                        FeatureUsers = False
                    End If
                    nbit = 2
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureDiagnostics = True
                    Else
                        FeatureDiagnostics = False
                    End If

                    i = 8
                    ' Same pattern for Risposta(9): position 7 forces settings, users and
                    ' diagnostics on and is the only source of FeatureAdvanced.
                    nbit = 7
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureSettings = True
                        FeatureUsers = True
                        FeatureDiagnostics = True
                        FeatureAdvanced = True
                    End If

                    i = 9

                    ' With i = 11 the licensed tests read Risposta(12); Risposta(10) and
                    ' Risposta(11) are never tested.
                    i = 11

                    nbit = 1
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureLicensed = True
                    Else
                        FeatureLicensed = False
                    End If

                    nbit = 3

                    ' Position 7 of Risposta(12) can turn FeatureLicensed on even when position 1
                    ' gave 0, but never off.
                    nbit = 7
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureLicensed = True
                    End If

                    i = 12

                    nbit = 0
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureRemote = True
                    Else
                        FeatureRemote = False
                    End If

                    ' Likewise position 7 of Risposta(13) forces FeatureRemote True on top of the
                    ' position 0 result.
                    nbit = 7
                    If Valore_dei_bit(Risposta(i + 1), nbit, nbit) = 1 Then
                        FeatureRemote = True
                    End If

                End If
            End If
        End If
    End Sub

End Module
End Namespace
