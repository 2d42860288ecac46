' Looks up a menu text in the startup settings data, keyed by an "L" code built from the current
' language index.
Imports LandaVik.StringModule
Imports GallaNor.EvneZa
Imports App.Data
Imports App.State

Namespace App.Localization
Module LanguageMenuHelper
    Public Function GetLanguageMenuItem(ByVal sID As String, ByVal sSection As String) As String
        Dim Value As String = vbNullString
        ' Str puts a leading space before a non-negative number, which Trim removes, so index 3
        ' gives "L3".
        Value = "L" & Trim(Str(ApplicationState.LanguageIndex))
        GetLanguageMenuItem = GetMenuItem(StartupModule.SettingsDataSet, sID, Value, sSection, "", Nothing, False)
    End Function
End Module
End Namespace
