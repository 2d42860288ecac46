' Shared helpers for the device windows: they store and read back which device file and list index
' a module uses, show DotNetBar toasts and alerts, and count visible grid rows. The settings
' helpers all read and write through DeviceSetupModule.DevicesXml under the section held in
' SettingsSection, so that field must be set before any of them runs. SaveDeviceSettingsFromFile
' writes the pair of keys, keyName & "Name" and keyName, that GetSettingFileName and
' GetDeviceIndexFromSetting later read back. The toast helpers set the shared ToastNotification
' styling just before each Show, so the last caller's colors and font stay in place until the next
' toast.
Imports AppSession
Imports DeviceGridHelpers
Imports DevComponents.DotNetBar
Imports TelvaVik

Namespace Constants
#Region "UTILITIES_MODULE"
Module DeviceHelpers
    Public AnimationStopwatch As Stopwatch = New Stopwatch
    Public IsBusy As Boolean
    Public ErrorMessages As List(Of String)
    Dim warningMessages As List(Of String)
    Public RefreshTimer As New Timer
    Public IsUpdatePending As Boolean
    Public ProgrammingContext As TalvaLor.Programming

    ''' <summary>
    ''' Section name passed to every settings read and write in this module; set it before calling
    ''' any of them.
    ''' </summary>
    Public SettingsSection As String

    ''' <summary>
    ''' Removes at most one leading asterisk: "*abc" gives "abc", "*" and "" give "", and "**a"
    ''' gives "*a"; any other text comes back unchanged.
    ''' </summary>
    Public Function StripLeadingAsterisk(text As String) As String
        'Cancella eventuale carattere iniziale asterisco.
        '---------------------------------------------------------------------------------
        Dim length As Integer

        length = Len(text)
        If length = 0 Then
            StripLeadingAsterisk = ""
        Else
            If Left(text, 1) = "*" Then
                If length = 1 Then
                    StripLeadingAsterisk = ""
                Else
                    StripLeadingAsterisk = Right(text, length - 1)
                End If
            Else
                StripLeadingAsterisk = text
            End If
        End If
    End Function
    '
    Public Function GetDeviceIndexFromSetting(moduleName As String, keyName As String) As Integer
        ' Prefers the stored file name, which is completed with ".XML" and resolved to a list
        ' index; the stored numeric key decides only when the name is blank or the lookup returns
        ' a negative index, and it is read with Val, so non-numeric text gives 0.
        Dim deviceIndex As Integer

        Dim fileName As String
        fileName = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, SettingsSection, moduleName, keyName & "Name", False)
        ' The extension is added only to a nonblank name that lacks it, checked
        ' case-insensitively: "Pump" becomes "Pump.XML", while "pump.xml" is kept as it is.
        If ((fileName.Trim.Length > 0) AndAlso (Not fileName.ToUpper.EndsWith(".XML"))) Then
            fileName += ".XML"
        End If
        If (fileName.Trim = "") Then
            deviceIndex = Val(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, SettingsSection, moduleName, keyName, False))
        Else
            deviceIndex = DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(fileName)
            If (deviceIndex < 0) Then
                ' se != -1 allora era già completo come multideviceName (cioè "pippo*01)
                deviceIndex = Val(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, SettingsSection, moduleName, keyName, False))
            End If
        End If


        ' Only an index past the end of the Devices table is reset: with 5 rows a stored 7 becomes
        ' 0, while 4 is kept.
        If deviceIndex >= DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows.Count Then
            deviceIndex = 0
        End If
        Return deviceIndex
        'Recupera l'indice d'ordine della lista dei devices associato al
        'modulo: ciascun modulo è univocamente individuato dall'indirizzo.
        '=================================================================
    End Function
    '
    Public Function GetSettingFileName(moduleName As String, keyName As String) As String

        ' Same name completion as in GetDeviceIndexFromSetting, but the name is not resolved to an
        ' index; a blank setting comes back blank.
        Dim fileName As String
        fileName = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, SettingsSection, moduleName, keyName & "Name", False)
        If ((fileName.Trim.Length > 0) AndAlso (Not fileName.ToUpper.EndsWith(".XML"))) Then
            fileName += ".XML"
        End If
        Return fileName
    End Function
    '
    Public Sub SaveDeviceSettingsFromFile(moduleName As String, keyName As String, filePath As String, deviceIndex As Integer)

        ' Only the bare file name is stored under keyName & "Name", and the index under keyName,
        ' the pair GetDeviceIndexFromSetting reads back; for "dir\Pump.xml" with index 3 these are
        ' "Pump.xml" and "3".
        Dim fileName As String 'solo il nome del file (senza il path)
        fileName = System.IO.Path.GetFileName(filePath)
        DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, SettingsSection, moduleName, keyName & "Name", fileName, False, False)
        DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, SettingsSection, moduleName, keyName, deviceIndex.ToString.Trim, False, False)

        Dim deviceKey As String
        ' The full path, not the bare name, is used to find the device key with its multi-device
        ' ID; the file name without extension is then stored as the complete device.
        deviceKey = DeviceSetupModule.DevicesXml.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(filePath)

        DeviceSetupModule.DevicesXml.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(deviceKey)
        DeviceSetupModule.DevicesXml.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(System.IO.Path.GetFileNameWithoutExtension(filePath))

        'Set a keyword Name which save the name of the panel with associated
        'module (window related to the module) 
        '=============================================================================
    End Sub
    '
    Public Sub ShowSuccessToast(message As String)
        ' An empty message shows nothing. Display time grows with the text: 40 characters give 40
        ' * 50 = 2000 as the timeout argument.
        If (message <> "") Then
            ' ToastNotification styling is shared, so it is set on every call; ShowInfoToast
            ' overwrites the same properties with its own colors.
            ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
            ToastNotification.ToastBackColor = Color.LightGreen
            ToastNotification.ToastForeColor = Color.Black
            ' The font size is recalculated for the current grid scale factor before the toast
            ' font is built from it.
            GallaNor.FontModule.RecalcCustomFontSize(DeviceGridUtilities.ScaleFactor)
            ToastNotification.ToastFont = New Font("Microsoft Sans Serif", GallaNor.FontModule.GetCustomFontSize(DeviceGridUtilities.ScaleFactor))
            ToastNotification.Show(My.Forms.frmMDI, message, My.Resources.green_check_32, Len(message) * 50, eToastGlowColor.Blue, eToastPosition.BottomCenter)
        End If

    End Sub
    '
    Public Sub ShowWarningAlert(owner As Control, message As String)
        ' Delegates to UIAlertUtilities with a yellow color, owned by the caller's control.
        UIAlertUtilities.SuperNonBlockingWarningMessage(owner, message, Color.Yellow, 0)

    End Sub
    '
    Public Sub ShowInfoToast(owner As Control, message As String)
        ' Same empty-message and duration rules as ShowSuccessToast, but the toast sits on the
        ' given owner, has no image, uses orange and dark blue, and reads the font size without
        ' recalculating it first.
        If (message <> "") Then
            ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
            ToastNotification.ToastBackColor = Color.Orange
            ToastNotification.ToastForeColor = Color.DarkBlue
            ToastNotification.ToastFont = New Font("Microsoft Sans Serif", GallaNor.FontModule.GetCustomFontSize(DeviceGridUtilities.ScaleFactor))
            ToastNotification.Show(owner, message, Nothing, Len(message) * 50, eToastGlowColor.Blue, eToastPosition.BottomCenter)
        End If

    End Sub
    '
    Public Function CountVisibleRows(grid As AdvancedDataGridView.TreeGridView) As Integer
        ' Counts rows whose Visible flag is set; an empty grid gives 0.
        Dim count As Integer
        Dim rowIndex As Integer
        count = 0
        For rowIndex = 0 To grid.Rows.Count - 1
            If grid.Rows(rowIndex).Visible Then
                count += 1
            End If
        Next
        Return count
    End Function
    '
End Module
#End Region
End Namespace
