' Types text into the input box of the value editor and of the bit-field editor, then checks the
' value each one hands back. Edit first sets up one calibration for TESTECU and a 2-byte type-1
' object with a default ScaleConverter. It then registers a DialogDriver handler that types the
' text and presses _comandi_0. Only then does it call EditCalibrationValue with limits 500..1500,
' because the box is shown inside that call. The edited value comes back through the argument.
Imports GallaNor
Imports Microsoft.Win32
Imports VallaLin

''' <summary>
''' A value typed into the editor's input box for a 2-byte object with edit limits 500..1500
''' (CalibrationGridModule.EditCalibrationValue, as the tree's value cell opens it).
''' </summary>
Public Class ValueEditTests

    Private Shared Function Edit(typed As String, start As Double, Optional representation As Integer = 0) As Double
        Registry.SetValue("HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1")
        Dim comm = ECTCommunicationModule.GetIps(False)(0).ECTCommObj
        comm.DevIDVAR("TESTECU") = New DeviceMapClass With {.LSBMSB = True}
        Dim calibration As New TalvaLor.Calibration(1, comm, False, Nothing, Nothing, Nothing, LandaVik.LorneNex.AlterDeviceEnum.CanAlterDevice, New List(Of String))
        calibration.BasicCalibrationInfo.Devicename = "TESTECU"
        App.State.ApplicationState.Calibrations = {calibration}
        App.Data.StartupModule.DeviceXmlStore = New ECTDbClassLibrary.JalvaNo() With {.DisableSettingWriteProperty = True}
        ' The representation is 0 unless a test passes one; the hex test passes 512.
        Dim idle As New OggettoDescrittoreClassFromDatabase With {.tipo = 1, .BytesSingolaVar = 2, .Representation_for_256_type = representation}
        idle.riga(2).Scaling = New ScaleConverter()

        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = typed
                                   DialogDriver.Press("_comandi_0")
                               End Sub)
        Dim value = start
        Dim cancelled As Boolean
        Using owner As New Form
            ' The value goes in as 800 and comes back changed through the same variable; the owner
            ' form is disposed right after the call.
            CalibrationGrid2.CalibrationGridModule.EditCalibrationValue(0, owner, value, "", "idle speed", idle, "IDLE_SPEED", "0", "rpm", idle.riga(2).Scaling, 500, 1500, False, cancelled)
        End Using
        ' Every Edit case expects the box to be accepted, not cancelled.
        Assert.False(cancelled)
        Return value
    End Function

    <Fact>
    Public Sub ValueInsideTheLimitsIsTaken()
        Assert.Equal(900.0, Edit("900", 800))
    End Sub

    <Fact>
    Public Sub ValueOutsideTheLimitsIsSetToTheNearestLimit()
        Assert.Equal(1500.0, Edit("2000", 800))
        Assert.Equal(500.0, Edit("100", 800))
    End Sub

    ''' <summary>A negative number typed for a value shown in hex (representation 512) is taken as its two's complement, 0xFFFF, not as 0.</summary>
    <Fact>
    Public Sub NegativeNumberForAHexValueIsTakenAsItsTwosComplement()
        ' Read as its two's complement, -1 is 0xFFFF = 65535, above the 1500 limit, so the nearest
        ' limit of 1500 is returned.
        Assert.Equal(1500.0, Edit("-1", 800, 512))
    End Sub

    ''' <summary>Text that is no number, typed into the bit-field editor (EditCalibrationBitValue), changes nothing.</summary>
    <Fact>
    Public Sub TextThatIsNoNumberLeavesTheBitFieldAsItWas()
        ' A 1-byte type-9 object, edited below with limits 1..7.
        Dim mode As New OggettoDescrittoreClassFromDatabase With {.tipo = 9, .BytesSingolaVar = 1}
        mode.riga(2).Scaling = New ScaleConverter()
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = "abc"
                                   DialogDriver.Press("_comandi_0")
                               End Sub)
        Dim value As Double = 5
        Dim cancelled As Boolean
        Using owner As New Form
            CalibrationGrid2.CalibrationGridModule.EditCalibrationBitValue(owner, value, 3, "mode", mode, "MODE", "0", "", mode.riga(2).Scaling, 1, 7, False, cancelled)
        End Using
        ' Unparseable text comes back as cancelled, and the value stays at its starting 5.
        Assert.True(cancelled)
        Assert.Equal(5.0, value)
    End Sub
End Class
