Imports Session = AppSession.DeviceSetupModule

''' <summary>The texts the memory interface looks up in ZenteVex.SDBX (loaded as its start loads it), in both languages.</summary>
<Collection("memory interface")>
Public Class LanguageTests

    Public Sub New(fixture As MemoryInterfaceSession)
    End Sub

    <Fact>
    Public Sub LookupsFindTheirTextsInBothLanguages()
        Dim was = Session.DefaultLanguage
        Try
            For Each lang In {0, 1}
                MenuNavigation.MenuController.ChangeLanguage(lang)
                ' message 40 with its two arguments, as the transmit page shows it
                Using box As New MessageCatcher
                    UiHelpers.AppUtilities.ShowDataMessageBox(Global.My.MyProject.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, Session.LanguageCode, MsgBoxStyle.OkOnly, 40, {"False", "True"})
                    Assert.Equal({"Trasferimento eseguito, ma la verifica dell'ID della centralina è diversa da quella del file del dispositivo (TestIdDevice: file False, centralina True): correggere il file del dispositivo.",
                                  "The transfer is done, but the ECU's ID check differs from the device file's (TestIdDevice: file False, ECU True): correct the device file."}(lang), box.Shown)
                End Using
                ' the S-record area list's title, a save dialog's title and the key button's tooltip
                Assert.Equal({"Scegli l'area S-record", "Choose the S-record area"}(lang), DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmListaIndirizziAreaSrecord", "RANGELIST_TITLE", Nothing))
                Assert.Equal({"Salva il binario come S-record o HEX", "Save the binary as S-record or HEX"}(lang), MenuData.MenuItems.GetOpenFileMenuItem("SAVE_XBIN_TITLE", "STANDARD_SAVE"))
                Assert.Equal({"Chiave dell'interfaccia assente: uscita protetta (CPT/CRP) attiva", "No interface key: protected output (CPT/CRP) on"}(lang), DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmMDI", "BUTTON_INTERFACEKEY_DOES_NOT_EXIST_BUT_IS_ENABLED", Nothing))
            Next
        Finally
            MenuNavigation.MenuController.ChangeLanguage(was)
        End Try
    End Sub
End Class
