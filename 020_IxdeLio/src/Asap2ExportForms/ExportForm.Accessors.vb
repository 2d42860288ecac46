' Small accessors for the export form: one checker helper sets column display order, another makes
' a checker the active one, and Get/Set pairs expose the update and refresh timers.
Namespace Asap2ExportForms
Partial Friend Class ExportForm

    Private Sub PrepareChecker(ByVal checker As IxdeLio.CheckNameFormat)
        checker.SetColumnDisplayIndex()
    End Sub

    ''' <summary>
    ''' Raises no event itself. It only calls SetActiveChecker, as BuildCalibrationPages needs for
    ''' each page before that page's grid check.
    ''' </summary>
    Private Sub RaiseSharedVarsChangedEvent(ByVal checker As IxdeLio.CheckNameFormat)
        SetActiveChecker(checker)
    End Sub

    Friend Function GetUpdateTimer() As Timer
        Return UpdateTimer
    End Function

    Friend Sub SetUpdateTimer(value As Timer)
        UpdateTimer = value
    End Sub

    Friend Function GetRefreshTimer() As Timer
        Return RefreshTimer
    End Function

    Friend Sub SetRefreshTimer(value As Timer)
        RefreshTimer = value
    End Sub
End Class
End Namespace
