' Records a start tick for timing an activity, optionally publishing it to ControlRegistry, and
' turns arbitrary text into identifier-style strings that keep only letters, digits and
' underscores.
Imports LandaVik
Imports DeviceEditorControlRegistry

Namespace TimingAndNaming
Module IdentifierHelpers
    Private activityStartTick As Long

    ''' <summary>
    ''' The local start tick is always reset; only with IsStartTime is it also published to
    ''' ControlRegistry.
    ''' </summary>
    Public Sub Activity_Time_Start(ByVal s As String, Optional ByVal IsStartTime As Boolean = False)
        Dim start As Integer = My.Computer.Clock.TickCount
        If IsStartTime = True Then
            ControlRegistry.Activity_Time_Start_Value = start
            activityStartTick = start
        End If
        activityStartTick = start
    End Sub

    Public Function SanitizeIdentifier(ByVal s As String) As String
        If s = "" Then
            Return s
        End If
        Dim CharVal As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_"
        s = MASCHERA_INPUT_STRINGA_CUSTOM(s, CharVal, "_")
        ' Replace works on non-overlapping pairs, so it takes more than one pass; "a___b" becomes
        ' "a__b", then "a_b".
        While s.Contains("__") = True
            s = Replace(s, "__", "_")
        End While
        ' A leading digit gets an "I" prefix, so "9x" becomes "I9x".
        If IsNumeric(s.Substring(0, 1)) Then
            s = "I" & s
        End If
        Return s
    End Function

End Module
End Namespace
