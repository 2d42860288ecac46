' Reads and writes a device pairing kept in the device XML settings, and shows toast
' notifications. SaveDeviceSettings stores a paired device under two keys: its file name under
' name_string & "Name" and its index under name_string. ResolveDeviceIndex reads those same keys
' back, trying the name first and the number second. The three toast helpers restyle DotNetBar's
' static ToastNotification properties before each Show, so every call overwrites the styling left
' by the one before.
Option Strict On
Option Explicit On


Imports System.IO
Imports ECTDbClassLibrary
Imports TalvaLor
Imports IxneLor
Imports App.Data
Imports App.State



Namespace DeviceHelpers
Partial Module DeviceUtilities
    Public IsSettingsLoaded As Boolean


    Public PendingDeviceNames As List(Of String)
    ''' <summary>
    ''' Returns a non-negative index. The name lookup wins, and the stored number is the fallback.
    ''' pair_name is handed back as read and may be blank.
    ''' </summary>
    Public Function ResolveDeviceIndex(ByVal pair_name_checked As String, ByVal name_string As String, ByRef pair_name As String) As Integer
        Dim device_index_ As Integer = -1

        pair_name = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, SettingsSection, _
                                                             pair_name_checked, name_string & "Name", False)
        If pair_name.Trim <> "" Then
            device_index_ = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(pair_name)

            If device_index_ < 0 Then
                ' Val turns a blank or non-numeric setting into 0, so a missing number selects the
                ' first device.
                device_index_ = CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, SettingsSection, _
                                                             pair_name_checked, name_string, False)))
            End If
        End If

        ' With 5 device rows, a stored 7 and a stored -1 both become 0. A blank pair name leaves
        ' -1, which also ends as 0.
        If device_index_ < 0 Then
            device_index_ = 0
        Else
            If device_index_ >= StartupModule.DeviceXmlStore.deviceListDataSet.Tables("Devices").Rows.Count Then
                device_index_ = 0
            End If
        End If
        If device_index_ >= 0 Then
            ' A device with children yields the index after it: index 3 with two children returns
            ' 4.
            If StartupModule.DeviceXmlStore.GetDevice_ChildrenCount(device_index_) > 0 Then
                device_index_ = device_index_ + 1
            End If
        End If

        Return device_index_
    End Function


    ''' <summary>
    ''' The .XML test ignores case, so "dev1" becomes "dev1.XML" while "dev1.xml" is kept. Only the
    ''' file-name part, without directories, is stored and looked up.
    ''' </summary>
    Public Sub SaveDeviceSettings(ByVal pair_name_checked As String, ByVal name_string As String, ByVal pair_name_ As String)
        If Not pair_name_.ToUpper().EndsWith(".XML") Then
            pair_name_ += ".XML"
        End If
        Dim paired_dev_file_name As String = System.IO.Path.GetFileName(pair_name_)

        Dim paired_device_index As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(paired_dev_file_name)

        ' These two writes fill exactly the keys that ResolveDeviceIndex reads.
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, _
                                                             SettingsSection, pair_name_checked, name_string & "Name", paired_dev_file_name, False, False)

        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, _
                                                             SettingsSection, pair_name_checked, name_string, CStr(paired_device_index).Trim, False, False)
        Dim baseName As String
        Dim device_complete_path As String

        baseName = StartupModule.DeviceXmlStore.GetDevice_BaseName_FromDeviceIndex(paired_device_index)
        device_complete_path = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(paired_device_index)
        ' The multi-device id comes from the full pair_name_, not the bare file name. The registry
        ' then receives the base name and the file name of that path without its extension.
        device_complete_path = StartupModule.DeviceXmlStore.InsertMultiDeviceId(device_complete_path, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(pair_name_))
        StartupModule.DeviceXmlStore.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(baseName)
        StartupModule.DeviceXmlStore.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(System.IO.Path.GetFileNameWithoutExtension(device_complete_path))
    End Sub

    Public Sub ShowGreenToast(ByVal message As String)
        Dim fontsize As Single

        ' An empty message returns before any styling, so the shared toast settings stay as the
        ' last call left them.
        If message = "" Then
            Exit Sub
        End If
        DevComponents.DotNetBar.ToastNotification.CustomGlowColor = System.Drawing.Color.FromArgb(48, System.Drawing.Color.Red)

        DevComponents.DotNetBar.ToastNotification.ToastBackColor = System.Drawing.Color.LightGreen
        DevComponents.DotNetBar.ToastNotification.ToastForeColor = System.Drawing.Color.Black
        ' The size follows the menu font setting, and a new Font is built on every call.
        fontsize = GallaNor.FontModule.GetCustomFontSize(ApplicationState.MenuFontSizeInPoints)
        Dim f As System.Drawing.Font = New Font("Microsoft Sans Serif", fontsize)
        DevComponents.DotNetBar.ToastNotification.ToastFont = f

        ' The timeout is 50 per character, so a 40-character message gives 2000. Only this helper
        ' passes an image, the green_check_32 resource.
        DevComponents.DotNetBar.ToastNotification.Show(My.Forms.MainForm, message, CType(My.Resources.ResourceManager.GetObject("green_check_32"), System.Drawing.Image), Len(message) * 50, DevComponents.DotNetBar.eToastGlowColor.Blue, DevComponents.DotNetBar.eToastPosition.BottomCenter)
    End Sub


    ''' <summary>
    ''' Same as ShowGreenToast, but orange with dark blue text and no image.
    ''' </summary>
    Public Sub ShowOrangeToast(ByVal message As String)
        Dim fontsize As Single

        If message = "" Then
            Exit Sub
        End If
        DevComponents.DotNetBar.ToastNotification.CustomGlowColor = System.Drawing.Color.FromArgb(48, System.Drawing.Color.Red)

        DevComponents.DotNetBar.ToastNotification.ToastBackColor = System.Drawing.Color.Orange
        DevComponents.DotNetBar.ToastNotification.ToastForeColor = System.Drawing.Color.DarkBlue
        fontsize = GallaNor.FontModule.GetCustomFontSize(ApplicationState.MenuFontSizeInPoints)
        Dim f As System.Drawing.Font = New Font("Microsoft Sans Serif", fontsize)
        DevComponents.DotNetBar.ToastNotification.ToastFont = f

        DevComponents.DotNetBar.ToastNotification.Show(My.Forms.MainForm, message, Nothing, Len(message) * 50, DevComponents.DotNetBar.eToastGlowColor.Blue, DevComponents.DotNetBar.eToastPosition.BottomCenter)
    End Sub
    ''' <summary>
    ''' Same styling as ShowOrangeToast, but the toast is anchored on parent_control instead of
    ''' MainForm.
    ''' </summary>
    Public Sub ShowToastOnControl(ByVal parent_control As System.Windows.Forms.Control, ByVal message As String)
        Dim fontsize As Single

        If message = "" Then
            Exit Sub
        End If
        DevComponents.DotNetBar.ToastNotification.CustomGlowColor = System.Drawing.Color.FromArgb(48, System.Drawing.Color.Red)

        DevComponents.DotNetBar.ToastNotification.ToastBackColor = System.Drawing.Color.Orange
        DevComponents.DotNetBar.ToastNotification.ToastForeColor = System.Drawing.Color.DarkBlue
        fontsize = GallaNor.FontModule.GetCustomFontSize(ApplicationState.MenuFontSizeInPoints)
        Dim f As System.Drawing.Font = New Font("Microsoft Sans Serif", fontsize)
        DevComponents.DotNetBar.ToastNotification.ToastFont = f

        DevComponents.DotNetBar.ToastNotification.Show(parent_control, message, Nothing, Len(message) * 50, DevComponents.DotNetBar.eToastGlowColor.Blue, DevComponents.DotNetBar.eToastPosition.BottomCenter)
    End Sub
End Module
End Namespace
