' Serialises a calibration entry's data and pushes it as a WM_COPYDATA message to the calibration
' and display message-manager windows, which are found by their window titles. Both public methods
' repeat the same steps for each target: find the window, copy the bytes from ToByteArray into
' CoTaskMem, point a COPYDATASTRUCT at them, send, then free. SendCalibrationDataToWindows tries
' both targets with code 1001. SendCalibrationDataExceptClient uses code 1301 and skips the target
' that matches the client kind recorded in the data.
Imports System.Runtime.InteropServices
Imports GallaNor
Imports GallaNor.EvneZa
Imports GallaNor.MessageModule
Imports GallaNor.ProcessAndWindowModule
Imports ToolWindowManagement.ToolWindowController

Namespace CalibrationMessaging
Module CalibrationDataSender

    ''' <summary>
    ''' Powrprof entry point that suspends or hibernates the machine, depending on the hibernate
    ''' flag.
    ''' </summary>
    Declare Function SetSuspendState Lib "Powrprof" Alias "SetSuspendState" (ByVal hibernate As Integer, ByVal forceCritical As Integer, ByVal disableWakeEvent As Integer) As Integer

    ''' <summary>
    ''' ANSI user32 entry point; lpvParam is ByRef so the native side works on the caller's
    ''' NativeRect in place rather than on a copy.
    ''' </summary>
    Declare Function SystemParametersInfoA Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Int32, ByVal uParam As Int32, ByRef lpvParam As EcuMainMenuApp.MainMenuStartup.NativeRect, ByVal fuWinIni As Int32) As Int32
    Public RetryCount As Integer
    Public IsSendEnabled As Boolean
    Public PendingMessageCount As Integer
    Public DefaultTimeout As Integer

    ''' <summary>
    ''' Sends the entry's calibration data to the display manager first and then to the calibration
    ''' manager. A window that is not found is skipped. Any exception ends the method quietly
    ''' because the Catch is empty, so a failure in the first send also skips the second.
    ''' </summary>
    Public Sub SendCalibrationDataToWindows(ByVal e As CalibrationEditing.CalibrationEditRegistry.CalibrationEntry)
        Dim pdati As PassaggioDatiEditazioneCalibrazione = e.CalibrationData


        Try
            ' ************************************************************************* 
            ' ************************************************************************* 
            ' ** Send New Calibration data to TELLARODN_DISPLAY_MSG_MANAGER
            ' ************************************************************************* 
            ' ************************************************************************* 
            Dim pCalibration As System.IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
            ' The handle converts to Integer and any nonzero value counts as True, so a zero
            ' handle from a failed lookup skips this whole block.
            If pCalibration.ToInt32 Then
                Dim b() As Byte
                ReDim b(0 To pdati.StructureSize)
                b = pdati.ToByteArray
                ' The unmanaged buffer holds exactly StructureSize bytes. For example, a size of
                ' 256 allocates 256 bytes, copies the first 256 bytes of b and reports 256 in
                ' cbData. ToByteArray must therefore return at least that many bytes, or
                ' Marshal.Copy throws.
                Dim pData As IntPtr = Marshal.AllocCoTaskMem(pdati.StructureSize)
                Marshal.Copy(b, 0, pData, pdati.StructureSize)
                Dim cp As MessageModule.COPYDATASTRUCT
                cp.cbData = pdati.StructureSize
                ' Class Handle
                cp.dwData = System.IntPtr.Zero
                ' lpData and cbData together describe the payload to the receiver, so both must
                ' refer to the same buffer and size.
                cp.lpData = pData
                ' e' messo cp cosi viene passato per reference e non per value
                SuperSendMessageCopy(pCalibration, WM_COPYDATA, 1001, cp)
                ' Freeing here relies on the receiver having finished reading lpData by the time
                ' SuperSendMessageCopy returns.
                Marshal.FreeCoTaskMem(pData)
            End If

            ' ************************************************************************* 
            ' ************************************************************************* 
            ' ** Send New Calibration data to TELLARODN_CALIBRATION_MSG_MANAGER
            ' ************************************************************************* 
            ' ************************************************************************* 
            pCalibration = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
            ' Same sequence as the display block, aimed at the calibration message manager and
            ' again using code 1001.
            If pCalibration.ToInt32 Then
                Dim b() As Byte
                ReDim b(0 To pdati.StructureSize)
                b = pdati.ToByteArray
                Dim pData As IntPtr = Marshal.AllocCoTaskMem(pdati.StructureSize)
                Marshal.Copy(b, 0, pData, pdati.StructureSize)
                Dim cp As MessageModule.COPYDATASTRUCT
                cp.cbData = pdati.StructureSize
                ' Class Handle
                cp.dwData = System.IntPtr.Zero
                cp.lpData = pData
                ' e' messo cp cosi viene passato per reference e non per value
                SuperSendMessageCopy(pCalibration, WM_COPYDATA, 1001, cp)
                Marshal.FreeCoTaskMem(pData)
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Announces the entry's data to the two message managers with code 1301, skipping the manager
    ''' whose client kind matches ECTModifierClientID. With Displays, only the calibration manager
    ''' is messaged; with CalibrationEditor, only the display manager; with any other value, both
    ''' are.
    ''' </summary>
    Public Sub SendCalibrationDataExceptClient(ByVal e As CalibrationEditing.CalibrationEditRegistry.CalibrationEntry)
        Dim pdati As EvneZa.PassaggioDatiEditazioneCalibrazione = e.CalibrationData
        Try
            ' ************************************************************************* 
            ' ************************************************************************* 
            ' ** Tell TELLARODN_DISPLAY_MSG_MANAGER that the new Table Structure is ready
            ' ************************************************************************* 
            ' ************************************************************************* 
            If pdati.ECTModifierClientID <> ECTModifierClientIDEnum.Displays Then
                Dim pCalibration As System.IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    Dim b() As Byte
                    ReDim b(0 To pdati.StructureSize)
                    b = pdati.ToByteArray
                    Dim pData As IntPtr = Marshal.AllocCoTaskMem(pdati.StructureSize)
                    Marshal.Copy(b, 0, pData, pdati.StructureSize)
                    Dim cp As MessageModule.COPYDATASTRUCT
                    cp.cbData = pdati.StructureSize
                    ' Class Handle
                    cp.dwData = System.IntPtr.Zero
                    cp.lpData = pData
                    ' e' messo cp cosi viene passato per reference e non per value
                    SuperSendMessageCopy(pCalibration, WM_COPYDATA, 1301, cp)
                    Marshal.FreeCoTaskMem(pData)
                End If
            End If

            ' ************************************************************************* 
            ' ************************************************************************* 
            ' ** Tell TELLARODN_CALIBRATION_MSG_MANAGER that the new Table Structure is ready
            ' ************************************************************************* 
            ' ************************************************************************* 
            If pdati.ECTModifierClientID <> ECTModifierClientIDEnum.CalibrationEditor Then
                Dim pCalibration As System.IntPtr = GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
                If pCalibration.ToInt32 Then
                    Dim b() As Byte
                    ReDim b(0 To pdati.StructureSize)
                    b = pdati.ToByteArray
                    Dim pData As IntPtr = Marshal.AllocCoTaskMem(pdati.StructureSize)
                    Marshal.Copy(b, 0, pData, pdati.StructureSize)
                    Dim cp As MessageModule.COPYDATASTRUCT
                    cp.cbData = pdati.StructureSize
                    ' Class Handle
                    cp.dwData = System.IntPtr.Zero
                    cp.lpData = pData
                    ' e' messo cp cosi viene passato per reference e non per value
                    SuperSendMessageCopy(pCalibration, WM_COPYDATA, 1301, cp)
                    Marshal.FreeCoTaskMem(pData)
                End If

            End If
        Catch
        End Try
    End Sub

End Module
End Namespace
