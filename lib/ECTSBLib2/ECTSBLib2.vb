''' <summary>
''' The ids the tools put in wParam of the suite's window messages (WM_ECTDN_NOTIFY, WM_ECTDN_NOTIFY_REQUEST,
''' WM_ECTDN_NOTIFY_WINDOWSTATE, WM_ECTDN_DEVICELISTSTATUSCHANGE): the application ids of LandaVik.LorneNex.APP_IDs.
''' </summary>
Public Class ECTSBLib2

    Public Enum ECTApplicationTypeID As Integer
        ECT32_APPTYPEID_NONE = 0
        ECT32_CALIBRATION_MSG_MANAGER = LandaVik.LorneNex.APP_IDs.ECT_CALIBRATIONEDITOR
        ECT32_DISPLAYS_MSG_MANAGER = LandaVik.LorneNex.APP_IDs.ECT_DISPLAY
        ECT32_DEVICELIST_MSG_MANAGER = LandaVik.LorneNex.APP_IDs.ECT_DEVICELIST
        ECT32_DEVICELIST_EDITOR = LandaVik.LorneNex.APP_IDs.ECT_DEVICEEDITOR2
        ECT32_PROGRAMMER_MSG_MANAGER = LandaVik.LorneNex.APP_IDs.ECT_PROGRAMMER
        ECT32_CHARTINGTOOL = LandaVik.LorneNex.APP_IDs.ECT_CHARTINGTOOL
        ECT32_ASAP3_MANAGER = LandaVik.LorneNex.APP_IDs.ECT_ASAP3
        ECT32_OSCILLOSCOPE = LandaVik.LorneNex.APP_IDs.ECT_OSCILLOSCOPE
    End Enum

    ' The window whose state a tool reports (WM_ECTDN_NOTIFY_WINDOWSTATE, sent by 034, 027, 029, 024).
    Public Enum ECTDeviceManagementWindowTypeID As Integer
        DM_WINDOWTYPE_NONE = 0
        DM_WINDOWTYPE_CALIBRATION = LandaVik.LorneNex.APP_IDs.ECT_CALIBRATIONEDITOR
        DM_WINDOWTYPE_DISPLAYS = LandaVik.LorneNex.APP_IDs.ECT_DISPLAY
        DM_WINDOWTYPE_PROGRAMMER = LandaVik.LorneNex.APP_IDs.ECT_PROGRAMMER
        DM_WINDOWTYPE_ASAP3 = LandaVik.LorneNex.APP_IDs.ECT_ASAP3
    End Enum

    ' The device list's status change (WM_ECTDN_DEVICELISTSTATUSCHANGE, sent by the device list of 006).
    Public Enum ECTDevicelistStatusChangeID As Integer
        DLSTATUSCHANGE_REDISPLAY = LandaVik.LorneNex.APP_IDs.ECT_DEVICELIST
    End Enum

End Class
