' Holds the two menu DataSets and looks up menu text in the main one for the current language.
' CreateDataSets must run before any lookup. DisposeDataSets disposes both sets, but the fields
' still point at the disposed objects afterwards.
Namespace MenuData
Module MenuItems
    Public MainMenuData As DataSet
    Public ContextMenuData As DataSet

    '-----------------------------------------------------------------
    Public Sub CreateDataSets()

        MainMenuData = New DataSet
        ContextMenuData = New DataSet
    End Sub
    Public Sub DisposeDataSets()
        '-----------------------------------------------------------------
        MainMenuData.Dispose()
        ContextMenuData.Dispose()
    End Sub
    Public Function GetLocalizedMenuItem(ByVal AZSTRING As String, ByVal Theme As String) As String
        '-----------------------------------------------------------------
        Dim itemMenuId As String = ""
        ' Str$ puts a leading space before a non-negative number, which Trim removes, so a
        ' DefaultLanguage of 3 gives the key L3.
        itemMenuId = "L" & Trim(Str$(AppSession.DeviceSetupModule.DefaultLanguage))

        Return GallaNor.EvneZa.GetMenuItem(MainMenuData, AZSTRING, itemMenuId, Theme, "", Nothing, False)

    End Function

    Public Function GetOpenFileMenuItem(ByVal AZSTRING As String, ByVal Theme As String) As String
        '-----------------------------------------------------------------
        Return GallaNor.EvneZa.GetMenuItem(MainMenuData, "CmdOpenFile", AppSession.DeviceSetupModule.LanguageCode, AZSTRING, Theme, Nothing, False)

    End Function

End Module
End Namespace
