' Fetches localized menu texts from the startup settings data in the current language code, and
' either applies them to a control or returns them to the caller; each method differs only in the
' arguments it hands to the shared GetMenuItem lookup.
Namespace App.Menus
Module MenuTextHelper

	Public Sub ApplyMenuText(ByVal m_CalibC As DalmeTra.CalibC, ByVal pControl As System.Windows.Forms.Control)
		Dim sID As String = ""
		Dim Text As String = ""

		' CStr turns a Nothing Tag into an empty string, so controls with no Tag or an empty one
		' are left untouched.
		If CStr(pControl.Tag) = "" Then Exit Sub

		' The lookup key comes from the control's Tag, in the "frmMainMenu" section that the
		' editor's other texts use.
		sID = CStr(pControl.Tag)
		Dim bError As Boolean
		Text = GallaNor.EvneZa.GetMenuItem(App.Data.StartupModule.SettingsDataSet, "frmMainMenu", App.State.ApplicationState.LanguageCode, sID, "", Nothing, bError)

		If bError Then
			pControl.Text = Text
		End If

	End Sub

	Public Function GetOpenFileCommandText(ByVal sID As String, ByVal DialogText As String) As String

		' The section is always "CmdOpenFile", whatever sID is given, and DialogText is passed
		' through to the lookup.
		GetOpenFileCommandText = GallaNor.EvneZa.GetMenuItem(App.Data.StartupModule.SettingsDataSet, "CmdOpenFile", App.State.ApplicationState.LanguageCode, sID, DialogText, Nothing, False)
	End Function

	Public Function GetMenuItemText(ByVal sID As String, ByVal DefaultText As String, ByVal ParamArray Values() As String) As String

		' Values go to the lookup unchanged, and the text it returns is passed through
		' ReplaceNewLineEscapeWithEnvironmentNewLine before being returned.
		GetMenuItemText = LandaVik.StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine(GallaNor.EvneZa.GetMenuItem(App.Data.StartupModule.SettingsDataSet, sID, App.State.ApplicationState.LanguageCode, DefaultText, "", Values, False))
	End Function

End Module
End Namespace
