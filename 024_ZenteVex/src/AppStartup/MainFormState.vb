' Holds shared main-form flags and groups calls that switch the MDI main form and its device
' toolbar on or off and rebuild the feature flags in Authorization.AuthorizationBits.
Namespace AppStartup
Module MainFormState
    Public DeviceLocked As Boolean
    Public MenuReady As Boolean
    Public ToolbarReady As Boolean
    Public LastMessage As String

    Public Sub MarkReady()
        MenuReady = True
        ToolbarReady = True
    End Sub

    ''' <summary>
    ''' WndProc compares suspend and resume wParam values against this 6 and ignores a match.
    ''' </summary>
    Public Function GetDefaultCode() As Integer
        Return 6
    End Function

    ''' <summary>
    ''' Sets eight feature flags True and leaves FeatureExtended, FeatureAdvanced and
    ''' FeatureLicensed untouched; LoadAuthorization calls it right after clearing every flag, so
    ''' these eight become the offline default.
    ''' </summary>
    Public Sub EnableAuthorizedFeatures()
        Authorization.AuthorizationBits.FeaturePrinting = True
        Authorization.AuthorizationBits.FeatureExport = True
        Authorization.AuthorizationBits.FeatureImport = True
        Authorization.AuthorizationBits.FeatureReports = True
        Authorization.AuthorizationBits.FeatureSettings = True
        Authorization.AuthorizationBits.FeatureUsers = True
        Authorization.AuthorizationBits.FeatureDiagnostics = True
        Authorization.AuthorizationBits.FeatureRemote = True
    End Sub

    ''' <summary>
    ''' Reloads with forceReload True before refreshing the status bar, so the bar shows the new
    ''' flags.
    ''' </summary>
    Public Sub ResetAuthorization()
        Authorization.AuthorizationBits.LoadAuthorization(True)
        DeviceSession.StatusBarUpdater.UpdateStatusBar()
    End Sub

    Public Sub DisableMainForm()
        CType(My.Forms.frmMDI.MainToolStripDev, Control).Enabled = False
        My.Forms.frmMDI.Enabled = False
        My.Forms.frmMDI.Visible = False
    End Sub

    Public Sub EnableMainForm()
        My.Forms.frmMDI.Visible = True
        My.Forms.frmMDI.Enabled = True
        CType(My.Forms.frmMDI.MainToolStripDev, Control).Enabled = True
    End Sub
End Module
End Namespace
