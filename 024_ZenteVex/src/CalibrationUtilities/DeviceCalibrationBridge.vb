#Region " Option "
Option Explicit On
Option Strict On
#End Region

#Region " Imports "
Imports TalvaLor
Imports AppSession

#End Region

Namespace CalibrationUtilities
''' <summary>
''' This module connects the device property lookup to the session values in DeviceSetupModule.
''' </summary>
Module DeviceCalibrationBridge

#Region " Linguaggio "
#End Region


#Region " Lettura delle info principali del prodotto "
    ''' <summary>
    ''' Restituisce la memory map diprogramamzione del firmware per tutti i dispositivi beta protocol based
    ''' Il Device posseduto viene catturato direttamente dal processo folante
    ''' 19/01/2012
    ''' </summary>
    ''' <param name="CP3XMLData">DataSet in cui viene caricata la mappa degli indirizzi da programmare</param>
    ''' <param name="UseExtendedInfo">Integrazione estesa delle info della mappa di programamzione (info di cotrollo)</param>
    ''' <param name="TargetDeviceExtendedInfo">Dataset in cui il processo folante mette le info ulteriori dell'assetto relativo al device direttamente acceduto</param>
    ''' <remarks></remarks>
    Public Sub ReadMainDeviceProgrammingMemoryMap(ByRef CP3XMLData As DataSet, ByVal UseExtendedInfo As Boolean, ByVal TargetDeviceExtendedInfo As String, ByRef DeviceKey As String)
        Dim changed As Boolean = False

        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.ServerNodes(0).ECTCommObj, Constants.DeviceHelpers.ErrorMessages, False, changed, False, False, CP3XMLData, UseExtendedInfo, TargetDeviceExtendedInfo, DeviceKey)
        DeviceSetupModule.CurrentDeviceId = DeviceKey

    End Sub

    ''' <summary>
    ''' After a device database read (MyRead_DEVICE_MACRO): takes the device's communication
    ''' properties from its tables into the communication object (DevIDVAR) and hands back the key
    ''' they are kept under, as ReadMainDeviceProgrammingMemoryMap does for the main device.
    ''' </summary>
    Public Sub ReadDeviceProperties(ByRef DeviceData As DataSet, ByVal databaseIsEncrypted As Boolean, ByVal DeviceFileWithMultiDeviceId As String, ByRef DeviceKey As String)
        Dim changed As Boolean = False

        DeviceProperties.Get_Properties_ByDeviceName(DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.ServerNodes(0).ECTCommObj, Constants.DeviceHelpers.ErrorMessages, False, changed, False, False, DeviceData, databaseIsEncrypted, DeviceFileWithMultiDeviceId, DeviceKey)
    End Sub

#End Region

End Module
End Namespace
