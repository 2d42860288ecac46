Imports GallaNor.AddressS.Locations
Imports LandaVik

Namespace TalvaLor
Public Module EvneZa

    ''' <summary>
    ''' Returns True only for a stored 0 or 1, which is left in telnerix; a missing or non-numeric
    ''' value counts as 0. Any other value or an error sets 0 and returns False.
    ''' </summary>
    Public Function GetCurrentLanguageIndexCode(ByRef telnerix As Integer) As Boolean ' in english or italian (language name e.g. eng, ita, to be retrieved by get current language name code)

        Try
            If Not Integer.TryParse(RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "Default Language", 0).ToString, telnerix) Then
                telnerix = 0
            End If

            If (telnerix = 0 OrElse telnerix = 1) Then 'default language is english
                Return True
            End If

            telnerix = 0

            Return False
        Catch
            telnerix = 0
            Return False
        End Try

    End Function

End Module
End Namespace
