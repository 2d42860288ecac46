' Scrolls a calibration editor's grid filter so a given breakpoint index becomes visible, with one
' method for the first breakpoint axis and one for the second. Both work the same way: an index
' after the first displayed one is reached by advancing the first displayed index one step at a
' time, and an earlier index is made the first displayed directly.
Option Strict On
Option Explicit On

Namespace BpGridLayout

Partial Module CalibrationCommands

#Region " STATIC MEMBERS "

    Public IsRebuildSuppressed As Boolean
    Private IsSyncing As Boolean

    Private LastScrollTicks As Long
    Private LastRefreshTicks As Long
    Private ScrollStartTicks As Long

    Private RefreshStartTicks As Long

#End Region

    Public Sub EnsureBp1Displayed(ByVal e As Integer, ByVal m As Integer)
        If App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1IsDisplayed(m) = False Then
            ' For example, with first displayed 5 and m 12, the start moves to 6, 7 and so on
            ' until index 12 shows. The loop stops after 100 steps, so m can still be hidden
            ' afterwards.
            If m > App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetFirstDisplayedBp1 Then
                Dim p As Integer = 0
                Do
                    App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetFirstDisplayedBp1 + 1)
                    p += 1
                Loop While App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp1IsDisplayed(m) = False And p < 100
            Else
                ' An index at or before the start becomes the start, which shows it at once.
                App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(m)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same logic as EnsureBp1Displayed, applied to the second breakpoint axis.
    ''' </summary>
    Public Sub EnsureBp2Displayed(ByVal e As Integer, ByVal m As Integer)
        If App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2IsDisplayed(m) = False Then
            If m > App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetFirstDisplayedBp2 Then
                Dim p As Integer = 0
                Do
                    App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetFirstDisplayedBp2 + 1)
                    p += 1
                Loop While App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.GetBp2IsDisplayed(m) = False And p < 100
            Else
                App.State.ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(m)
            End If
        End If
    End Sub

End Module

End Namespace
