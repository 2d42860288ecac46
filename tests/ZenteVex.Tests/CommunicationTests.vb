Imports EcuInterfaceControl

''' <summary>Communication control: suspended (as the main menu's suspend message asks), the link is closed; a job's resume opens it again.</summary>
<Collection("memory interface")>
Public Class CommunicationTests

    Private ReadOnly session As MemoryInterfaceSession

    Public Sub New(fixture As MemoryInterfaceSession)
        session = fixture
    End Sub

    <Fact>
    Public Sub SuspendedLinkIsClosedAndResumedByTheNextJob()
        MainFormHelper.SuspendCommunication()
        Try
            Assert.False(MainFormHelper.IsOnlineMode)
            Assert.False(AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer())
        Finally
            Assert.Equal(MsgBoxResult.Ok, MainFormHelper.AskResumeCommunication(False))
        End Try
        Assert.True(MainFormHelper.IsOnlineMode)
        ' the ECU is reached again: a learn map programmed reads back
        Dim image(255) As Byte
        Call New Random(91).NextBytes(image)
        Dim changedId, newId As Boolean
        Assert.Equal(0, DeviceTools.DeviceGridSelection.RunOmniProgram(Nothing, True, "", "", 0, "", 0, New GallaNor.HybridData(image), "MAP.LRN", LandaVik.LorneNex.SoftwareCategory.Lrn, 0, session.DeviceFile, "",
                                                                       New TalvaLor.Programming.Instruction() {}, New GallaNor.CommonModuleAC.KeyValue() {}, 0, "", "", changedId, newId))
        Dim back() As Byte = {}
        Assert.True(MemoryDownloadTools.MemoryDownloadModule.DownloadMemoryWithProgress(0, MemoryInterfaceSession.Device, &H5000UL, 256, False, False, "", 1, 256, False, back, True))
        Assert.Equal(image, back)
    End Sub
End Class
