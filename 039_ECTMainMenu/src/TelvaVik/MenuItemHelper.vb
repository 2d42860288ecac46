' Thin wrappers over GetMenuItem that always read from MenuData and pass the startup language code
' and False as the last argument.
Imports GallaNor.EvneZa


Namespace TelvaVik
    Module MenuItemHelper

#Region "Definizioni"

        'Componenti Menu
        Public MenuData As DataSet
        'Componenti Standard
        Public FallbackMenuData As DataSet


#End Region

        Public Function GetMenuItemWithArgs(ByVal CommandName As String, ByVal CommandParameters As String, Optional ByVal Param As String() = Nothing) As String
            GetMenuItemWithArgs = GetMenuItem(MenuData, CommandName, EcuMainMenuApp.MainMenuStartup.LanguageCode, CommandParameters, "", Param, False)
        End Function

        ''' <summary>
        ''' Fixed CmdOpenFile lookup: CommandName and CommandParameters fill the fourth and fifth
        ''' argument slots, where the other wrappers put CommandParameters and an empty string.
        ''' </summary>
        Public Function GetOpenFileMenuItem(ByVal CommandName As String, ByVal CommandParameters As String) As String
            GetOpenFileMenuItem = GetMenuItem(MenuData, "CmdOpenFile", EcuMainMenuApp.MainMenuStartup.LanguageCode, CommandName, CommandParameters, Nothing, False)
        End Function
        ''' <summary>
        ''' Like GetMenuItemWithArgs with Param left as Nothing.
        ''' </summary>
        Public Function GetMenuItemByName(ByVal CommandName As String, ByVal CommandParameters As String) As String
            GetMenuItemByName = GetMenuItem(MenuData, CommandName, EcuMainMenuApp.MainMenuStartup.LanguageCode, CommandParameters, "", Nothing, False)
        End Function
    End Module
End Namespace
