''' <summary>
''' The .TABX files given on the command line (WorkspaceState.ImportDeviceDescriptor, as StartApplication calls it for
''' the first and the second): each opens in a window of the category its descriptor has in the device; two files of one
''' device stand side by side; a file of a device the list does not hold opens nothing.
''' </summary>
Public Class StartupFileTests

    Private Shared Function Tabx(folder As String, name As String, device As String, bytes As Byte()) As String
        Dim file = IO.Path.Combine(folder, name)
        IO.File.WriteAllText(file, "<MAP><CDFA><DeviceName>" & device & "</DeviceName><Descriptor>T</Descriptor><Notes /><Data>" & Convert.ToBase64String(bytes) & "</Data></CDFA></MAP>")
        Return file
    End Function

    <Fact>
    Public Sub TwoFilesOfOneDeviceOpenSideBySide()
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            App.Data.StartupModule.DeviceTable = App.Data.StartupModule.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(App.Data.StartupModule.DeviceManagement, Nothing, App.Data.StartupModule.AlterDeviceMode, "DalmeTra", False, True, False)
            Dim rest As Byte() = {10, 20, 30, 40, 80, 1, 2, 3, 4, 5, 6, 10, 20, 30, 7, 8, 9, 10, 20, 30, 40, 50, 60, 1, 2, 3, 4, 5, 6, 7, 8, 9}
            Dim first = Tabx(window.Data, "A.TABX", "ENGINE", New Byte() {&HE8, &H3, 90, 0, 69, 1}.Concat(rest).ToArray())
            Dim second = Tabx(window.Data, "B.TABX", "ENGINE", New Byte() {&HB0, &H4, 90, 0, 14, 1}.Concat(rest).ToArray())
            ReportServices.WorkspaceState.ImportDeviceDescriptor(Tabx(window.Data, "C.TABX", "NOSUCHDEVICE", rest))
            Dim cals = App.State.ApplicationState.Calibrations
            ' Each slot knows the device store, as the editor's start creates them.
            For Each x In cals
                x.JalvaNoObj = App.Data.StartupModule.DeviceXmlStore
            Next
            Assert.DoesNotContain(cals, Function(x) x.FormLoaded)

            ReportServices.WorkspaceState.ImportDeviceDescriptor(first)
            ReportServices.WorkspaceState.ImportDeviceDescriptor(second)
            Dim open = cals.Where(Function(x) x.FormLoaded AndAlso x.CalibrazioneCaricata).ToArray()
            Assert.Equal(2, open.Length)
            Assert.Equal({1000, 1200}, open.Select(Function(x) CInt(x.Calibration_0based_Array(0)) + 256 * x.Calibration_0based_Array(1)))
            Assert.All(open, Sub(x) Assert.Equal(LandaVik.LorneNex.SoftwareCategory.MainCalibration, x.Requested_Calibration_Category))
        End Using
    End Sub
    <Fact>
    Public Sub AFileNamedFromItsOwnFolderOpens()
        ' A start from the file's folder (a file association, the main menu's pass-through) names it relative to the current folder.
        Using window As New EngineWindow({&H84, &H3, 90, 0, 225, 0})
            App.Data.StartupModule.DeviceTable = App.Data.StartupModule.DeviceXmlStore.LoadDeviceListDataTableFromFileAndAddMultiDevice(App.Data.StartupModule.DeviceManagement, Nothing, App.Data.StartupModule.AlterDeviceMode, "DalmeTra", False, True, False)
            Tabx(window.Data, "SPARK.TABX", "ENGINE", New Byte() {&HE8, &H3, 90, 0, 69, 1})
            For Each x In App.State.ApplicationState.Calibrations
                x.JalvaNoObj = App.Data.StartupModule.DeviceXmlStore
            Next
            Dim folder = Environment.CurrentDirectory
            ' The editor's quiet mode answers its messages itself (a failed load's message would wait for a person).
            App.Data.StartupModule.DeviceAlterFlag = True
            Try
                Environment.CurrentDirectory = window.Data
                ReportServices.WorkspaceState.ImportDeviceDescriptor("SPARK.TABX")
            Finally
                Environment.CurrentDirectory = folder
                App.Data.StartupModule.DeviceAlterFlag = False
            End Try
            Dim open = App.State.ApplicationState.Calibrations.Single(Function(x) x.FormLoaded AndAlso x.CalibrazioneCaricata)
            Assert.Equal(1000, CInt(open.Calibration_0based_Array(0)) + 256 * open.Calibration_0based_Array(1))
            Assert.Equal(IO.Path.Combine(window.Data, "SPARK.TABX"), open.file_tabella.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End Using
    End Sub
    <Fact>
    Public Sub TheQuietModeAnswersAQuestionWithItsDefaultButton()
        ' A question whose answer the caller checks (Yes/No, and Yes/No with No as the default).
        App.Data.StartupModule.DeviceAlterFlag = True
        Try
            Assert.Equal(MsgBoxResult.Yes, App.Messages.GeneralUtilities.ShowDatabaseMessage(Nothing, Nothing, Nothing, "L1", MsgBoxStyle.YesNo, 37))
            Assert.Equal(MsgBoxResult.No, App.Messages.GeneralUtilities.ShowDatabaseMessage(Nothing, Nothing, Nothing, "L1", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 37))
        Finally
            App.Data.StartupModule.DeviceAlterFlag = False
        End Try
    End Sub
End Class
