' Keeps the ASAP 3 window's four grids in step with in-memory channel and device collections, runs
' a throttled connection and permission check, and writes a plain-text log. RefreshAsapWindows
' reads ChannelEntries, ChannelEntriesAlt, DeviceEntries and DeviceEntriesAlt and reconciles each
' with one grid, matching rows by the variable name stored in each row's Tag. PollConnectionState
' is paced by LastPollTick and can stop or restart communication. The log routines share
' LogFileNumber, so OpenAsapLogFile must run before FlushLogLines and CloseAsapLogFile, and the
' open and close act only while IsLoggingEnabled is set.
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.SuperGrid
Imports Asap3ClassLibrary
Imports TalvaLor
Imports GallaNor.CommonModuleAC
Imports LandaVik.Folders
Imports System.ComponentModel

Namespace App.Emulation

    Partial Module CalibrationLoader

#Region "   Dichiarazioni"

#Region "   Local variables"

        ''' <summary>
        ''' Tick count of the last completed poll; PollConnectionState compares it with the current
        ''' tick and rewrites it after each check. It is held as Long so the masked 32-bit
        ''' difference can be computed without overflow.
        ''' </summary>
        Public LastPollTick As Long

        ''' <summary>
        ''' File number handed out by FreeFile in OpenAsapLogFile and reused by FlushLogLines and
        ''' CloseAsapLogFile; it only refers to the log after the file has been opened.
        ''' </summary>
        Private LogFileNumber As Integer

#End Region

#End Region

#Region "   Finestra ASAP 3"

        ''' <summary>
        ''' Reconciles each grid with its source collection instead of rebuilding it: rows are found
        ''' by Tag, created only when missing, and cells are written only when their text differs
        ''' from the new text. Name, Unit and Emulator_LUN are set only when a row is created, while
        ''' Time and Value are refreshed on every call. The status and alarm grids are refreshed
        ''' only when CalibrationEnabledFlag is 1.
        ''' </summary>
        Public Sub RefreshAsapWindows()

            ' A refresh that starts while an update is running is skipped entirely, leaving
            ' IsRefreshing unchanged.
            If IsUpdateInProgress Then Exit Sub
            IsRefreshing = True
            ' Checked again after IsRefreshing is raised, so an update that began between the
            ' first check and the flag being set still leaves the grids alone.
            If IsUpdateInProgress Then
                ' If an update is already running, skip this refresh
                SuperDebugPrint("updating again?")
            Else

                ' Each grid has its own Try block, so an exception stops only that grid's loop,
                ' leaving its remaining rows unrefreshed, while the following grids are still
                ' refreshed.
                Try
                    ' More rows than entries means some rows are stale, so the whole grid is
                    ' cleared and the loop below recreates it: 5 rows for 4 entries ends with 4
                    ' freshly created rows.
                    If Asap3App.Asap3MainModule.DeviceGrid.PrimaryGrid.Rows.Count > ChannelEntries.Values.Count Then
                        Asap3App.Asap3MainModule.DeviceGrid.PrimaryGrid.Rows.Clear()
                    End If
                    For Each entry As ChannelEntry In ChannelEntries.Values
                        Dim variableName As String = entry.Channel.AsapName
                        Dim targetRow As GridRow = Nothing
                        Dim candidateRow As GridRow = Nothing
                        ' Linear search on the Tag, so a refresh costs up to rows times entries
                        ' comparisons; the first row whose Tag equals the name is used.
                        For Each rowElement As GridElement In Asap3App.Asap3MainModule.DeviceGrid.PrimaryGrid.Rows
                            candidateRow = CType(rowElement, GridRow)
                            If CType(CType(candidateRow, GridElement).Tag, String) = variableName Then
                                targetRow = candidateRow
                                Exit For
                            End If
                        Next
                        ' The Tag is set before the row is added so later refreshes find it by
                        ' name.
                        If targetRow Is Nothing Then
                            targetRow = Asap3App.Asap3MainModule.DeviceGrid.PrimaryGrid.NewRow
                            CType(targetRow, GridElement).Tag = variableName
                            Asap3App.Asap3MainModule.DeviceGrid.PrimaryGrid.Rows.Add(targetRow)
                            If CType(targetRow.Cells("Name").Value, String) <> entry.Channel.AsapName Then targetRow.Cells("Name").Value = entry.Channel.AsapName
                            If CType(targetRow.Cells("Unit").Value, String) <> entry.Channel.Unit Then targetRow.Cells("Unit").Value = entry.Channel.Unit
                            ' StatusCode is a 1-based position in CachedEmulatorLuns: StatusCode 3
                            ' needs at least 3 cached entries and reads item 2; a larger code
                            ' leaves the LUN cell unset.
                            If CachedEmulatorLuns.Count >= entry.StatusCode Then
                                If CType(targetRow.Cells("Emulator_LUN").Value, String) <> CachedEmulatorLuns.Item(entry.StatusCode - 1).Id Then targetRow.Cells("Emulator_LUN").Value = CachedEmulatorLuns.Item(entry.StatusCode - 1).Id
                            End If
                        End If

                        '-  time update time
                        If CType(targetRow.Cells("Time").Value, String) <> DialogHelpers.MessageDialog.FormatValue(entry.LastUpdated, "yyyy/MM/dd HH:mm:ss.fff") Then targetRow.Cells("Time").Value = DialogHelpers.MessageDialog.FormatValue(entry.LastUpdated, "yyyy/MM/dd HH:mm:ss.fff")

                        '-  value
                        If entry.IsActive Then
                            ' Active entries show the value formatted with the channel's own
                            ' format string.
                            If CType(targetRow.Cells("Value").Value, String) <> DialogHelpers.MessageDialog.FormatValue(entry.Value, entry.Channel.Format) Then targetRow.Cells("Value").Value = DialogHelpers.MessageDialog.FormatValue(entry.Value, entry.Channel.Format)
                        Else
                            '-  if is Loading, set value to #
                            If CType(targetRow.Cells("Value").Value, String) = "#" Then Continue For
                            ' Inactive entries show # in place of a value; the check above avoids
                            ' rewriting a cell that already shows it.
                            targetRow.Cells("Value").Value = "#"
                        End If
                    Next
                Catch ex As Exception
                    ' Only which grid failed is reported, not the exception itself.
                    SuperDebugPrint("error while refreshing asap window - read values")
                End Try

                ' Same reconciliation as above, for ParameterGrid fed from ChannelEntriesAlt.
                Try
                    If Asap3App.Asap3MainModule.ParameterGrid.PrimaryGrid.Rows.Count > ChannelEntriesAlt.Values.Count Then
                        Asap3App.Asap3MainModule.ParameterGrid.PrimaryGrid.Rows.Clear()
                    End If
                    For Each entry As ChannelEntry In ChannelEntriesAlt.Values
                        Dim variableName As String = entry.Channel.AsapName
                        Dim targetRow As GridRow = Nothing
                        Dim candidateRow As GridRow = Nothing
                        For Each rowElement As GridElement In Asap3App.Asap3MainModule.ParameterGrid.PrimaryGrid.Rows
                            candidateRow = CType(rowElement, GridRow)
                            If CType(candidateRow.Tag, String) = variableName Then
                                targetRow = candidateRow
                                Exit For
                            End If
                        Next
                        If targetRow Is Nothing Then
                            targetRow = Asap3App.Asap3MainModule.ParameterGrid.PrimaryGrid.NewRow
                            CType(targetRow, GridElement).Tag = variableName
                            Asap3App.Asap3MainModule.ParameterGrid.PrimaryGrid.Rows.Add(targetRow)
                            If CType(targetRow.Cells("Name").Value, String) <> entry.Channel.AsapName Then targetRow.Cells("Name").Value = entry.Channel.AsapName
                            If CType(targetRow.Cells("Unit").Value, String) <> entry.Channel.Unit Then targetRow.Cells("Unit").Value = entry.Channel.Unit
                            If CachedEmulatorLuns.Count >= entry.StatusCode Then
                                If CType(targetRow.Cells("Emulator_LUN").Value, String) <> CachedEmulatorLuns.Item(entry.StatusCode - 1).Id Then targetRow.Cells("Emulator_LUN").Value = CachedEmulatorLuns.Item(entry.StatusCode - 1).Id
                            End If
                        End If

                        '-  time update time
                        If CType(targetRow.Cells("Time").Value, String) <> DialogHelpers.MessageDialog.FormatValue(entry.LastUpdated, "yyyy/MM/dd HH:mm:ss.fff") Then targetRow.Cells("Time").Value = DialogHelpers.MessageDialog.FormatValue(entry.LastUpdated, "yyyy/MM/dd HH:mm:ss.fff")

                        '-  value
                        If entry.IsActive Then
                            If CType(targetRow.Cells("Value").Value, String) <> DialogHelpers.MessageDialog.FormatValue(entry.Value, entry.Channel.Format) Then targetRow.Cells("Value").Value = DialogHelpers.MessageDialog.FormatValue(entry.Value, entry.Channel.Format)
                        Else
                            '-  if is Loading, set value to #
                            If CType(targetRow.Cells("Value").Value, String) = "#" Then Continue For
                            targetRow.Cells("Value").Value = "#"
                        End If
                    Next
                Catch ex As Exception
                    SuperDebugPrint("error while refreshing asap window - write values")
                End Try

                ' With calibration disabled the status and alarm grids are not touched and keep
                ' whatever they last showed.
                If Asap3App.Asap3MainModule.CalibrationEnabledFlag = 1 Then
                    Try
                        If Asap3App.Asap3MainModule.StatusGrid.PrimaryGrid.Rows.Count > DeviceEntries.Values.Count Then
                            Asap3App.Asap3MainModule.StatusGrid.PrimaryGrid.Rows.Clear()
                        End If
                        ' Device readings carry a table of values instead of a single value, and
                        ' use Index instead of StatusCode as the 1-based LUN position.
                        For Each reading As AsapTreeReading In DeviceEntries.Values
                            Dim variableName As String = reading.CalibrationItem.AsapName
                            Dim targetRow As GridRow = Nothing
                            Dim candidateRow As GridRow = Nothing
                            For Each rowElement As GridElement In Asap3App.Asap3MainModule.StatusGrid.PrimaryGrid.Rows
                                candidateRow = CType(rowElement, GridRow)
                                If CType(CType(candidateRow, GridElement).Tag, String) = variableName Then
                                    targetRow = candidateRow
                                    Exit For
                                End If
                            Next
                            If targetRow Is Nothing Then
                                targetRow = Asap3App.Asap3MainModule.StatusGrid.PrimaryGrid.NewRow
                                CType(targetRow, GridElement).Tag = variableName
                                Asap3App.Asap3MainModule.StatusGrid.PrimaryGrid.Rows.Add(targetRow)
                                If CType(targetRow.Cells("Name").Value, String) <> reading.CalibrationItem.AsapName Then targetRow.Cells("Name").Value = reading.CalibrationItem.AsapName
                                If CachedEmulatorLuns.Count >= reading.Index Then
                                    If CType(targetRow.Cells("Emulator_LUN").Value, String) <> CachedEmulatorLuns.Item(reading.Index - 1).Id Then targetRow.Cells("Emulator_LUN").Value = CachedEmulatorLuns.Item(reading.Index - 1).Id
                                End If
                            End If

                            '-  time update time
                            If CType(targetRow.Cells("Time").Value, String) <> DialogHelpers.MessageDialog.FormatValue(reading.Timestamp, "yyyy/MM/dd HH:mm:ss.fff") Then targetRow.Cells("Time").Value = DialogHelpers.MessageDialog.FormatValue(reading.Timestamp, "yyyy/MM/dd HH:mm:ss.fff")

                            '-  value
                            If reading.IsValid Then
                                ' Valid readings fill the row's child rows from the value table
                                ' through FillGridRows.
                                FillGridRows(targetRow, reading.ValueTable)
                            Else
                                ' An invalid reading empties the child rows so a stale table does
                                ' not stay on screen; a row that is already empty is skipped.
                                If targetRow.Rows.Count > 0 Then
                                    targetRow.Rows.Clear()
                                Else
                                    Continue For
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        SuperDebugPrint("error while refreshing asap window - read values")
                    End Try

                    ' Same as the status grid, for AlarmGrid fed from DeviceEntriesAlt.
                    Try
                        If Asap3App.Asap3MainModule.AlarmGrid.PrimaryGrid.Rows.Count > DeviceEntriesAlt.Values.Count Then
                            Asap3App.Asap3MainModule.AlarmGrid.PrimaryGrid.Rows.Clear()
                        End If
                        For Each reading As AsapTreeReading In DeviceEntriesAlt.Values
                            Dim variableName As String = reading.CalibrationItem.AsapName
                            Dim targetRow As GridRow = Nothing
                            Dim candidateRow As GridRow = Nothing
                            For Each rowElement As GridElement In Asap3App.Asap3MainModule.AlarmGrid.PrimaryGrid.Rows
                                candidateRow = CType(rowElement, GridRow)
                                If CType(CType(candidateRow, GridElement).Tag, String) = variableName Then
                                    targetRow = candidateRow
                                    Exit For
                                End If
                            Next
                            If targetRow Is Nothing Then
                                targetRow = Asap3App.Asap3MainModule.AlarmGrid.PrimaryGrid.NewRow
                                CType(targetRow, GridElement).Tag = variableName
                                Asap3App.Asap3MainModule.AlarmGrid.PrimaryGrid.Rows.Add(targetRow)
                                If CType(targetRow.Cells("Name").Value, String) <> reading.CalibrationItem.AsapName Then targetRow.Cells("Name").Value = reading.CalibrationItem.AsapName
                                If CachedEmulatorLuns.Count >= reading.Index Then
                                    If CType(targetRow.Cells("Emulator_LUN").Value, String) <> CachedEmulatorLuns.Item(reading.Index - 1).Id Then targetRow.Cells("Emulator_LUN").Value = CachedEmulatorLuns.Item(reading.Index - 1).Id
                                End If
                            End If

                            '-  time update time
                            If CType(targetRow.Cells("Time").Value, String) <> DialogHelpers.MessageDialog.FormatValue(reading.Timestamp, "yyyy/MM/dd HH:mm:ss.fff") Then targetRow.Cells("Time").Value = DialogHelpers.MessageDialog.FormatValue(reading.Timestamp, "yyyy/MM/dd HH:mm:ss.fff")

                            '-  value
                            If reading.IsValid Then
                                FillGridRows(targetRow, reading.ValueTable)
                            Else
                                If targetRow.Rows.Count > 0 Then
                                    targetRow.Rows.Clear()
                                Else
                                    Continue For
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        SuperDebugPrint("error while refreshing asap window - write values")
                    End Try
                End If
            End If

            ' Reset after every refresh that got past the first check, since all exceptions inside
            ' are caught above.
            IsRefreshing = False
        End Sub

        ''' <summary>
        ''' Cancellation and error are not acted upon; whatever the outcome, only the worker
        ''' reference is released.
        ''' </summary>
        Private Sub OnPrimaryWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            If e.Cancelled Then
            ElseIf e.Error IsNot Nothing Then
            Else
            End If
            PrimaryRefreshWorker = Nothing
        End Sub

        ''' <summary>
        ''' Same as OnPrimaryWorkerCompleted, for the secondary worker.
        ''' </summary>
        Private Sub OnSecondaryWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
            If e.Cancelled Then
            ElseIf e.Error IsNot Nothing Then
            Else
            End If
            SecondaryRefreshWorker = Nothing
        End Sub

#Region "   log"

        ''' <summary>
        ''' Starts a fresh log for each session: any previous file is deleted and the file is opened
        ''' for output.
        ''' </summary>
        Public Sub OpenAsapLogFile()
            If IsLoggingEnabled = False Then Exit Sub
            Dim logPath As String = Directory_Log_File_ECT() & "\ECT_ASAPLogFile.log"
            ' Verifica dell'esistenza del log e rimozione
            If IO.File.Exists(logPath) Then
                Try
                    ' A failed delete is only logged; opening in Output mode below still truncates
                    ' an existing file.
                    IO.File.Delete(logPath)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            ' FreeFile picks an unused file number, kept so the write and close routines target
            ' the same file.
            LogFileNumber = FreeFile()
            FileOpen(LogFileNumber, logPath, OpenMode.Output)
        End Sub

        ''' <summary>
        ''' Writes each buffered line trimmed of leading and trailing spaces; a failing line is
        ''' logged and the remaining lines are still written.
        ''' </summary>
        Private Sub FlushLogLines(ByRef lines As List(Of String))
            If IsLoggingEnabled Then
                For i As Integer = 0 To lines.Count - 1
                    Try
                        PrintLine(LogFileNumber, Trim(lines(i)))
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                Next
            End If
            ' The list is cleared even when logging is off, so callers' buffers do not keep
            ' growing.
            lines.Clear()
        End Sub

        ''' <summary>
        ''' Closes the file opened by OpenAsapLogFile through the shared file number.
        ''' </summary>
        Private Sub CloseAsapLogFile()
            If IsLoggingEnabled = False Then Exit Sub
            FileClose(LogFileNumber)
        End Sub

#End Region

        ''' <summary>
        ''' Runs the resume, connection and permission checks only once more than ElapsedTicks
        ''' milliseconds have passed since the last poll, then handles a pending restart request.
        ''' </summary>
        Private Sub PollConnectionState()

            ' Subtracting and masking to 32 bits gives the true elapsed time across TickCount
            ' wrapping: last 2147483000 and now -2147483000 give -4294966000, which masks to 1296.
            If ((CLng(My.Computer.Clock.TickCount) - LastPollTick) And &HFFFFFFFFL) > ElapsedTicks Then
                ValutoSeInibireStandBy()

                ' A requested resume is carried out before the connection check.
                If Asap3App.Asap3MainModule.IsResumeRequested Then
                    Asap3App.Asap3MainModule.ResumeCommunication()
                End If

                ' Only the first server node's connection is tested.
                If Not Asap3App.Asap3MainModule.ServerNodes(0).ECTCommObj.SCO_IlClientEstConnessoAlServer(False) Then
                    ' ResumeAttempts is set to 2 before communication is stopped after a lost
                    ' connection.
                    Asap3App.Asap3MainModule.ResumeAttempts = 2
                    '-  fermo Asap
                    StopCommunication()
                Else
                    ' check permission server side
                    If AuthorizationChecks.AuthorizationReader.ReadAuthorizations(True) Then
                        ' Communication stops when the server reports no authorization; if the
                        ' authorizations cannot be read, it keeps running and the failure is only
                        ' logged.
                        If Not AuthorizationChecks.AuthorizationReader.IsAuthorized Then
                            '-  fermo Asap
                            StopCommunication()
                        End If
                    Else
                        SuperDebugPrint("cannot read permissions")

                    End If
                End If

                ' The next interval is measured from after the checks, so their own duration does
                ' not count toward it.
                LastPollTick = My.Computer.Clock.TickCount

                ' IsFormReady acts as a one-shot request: it is cleared here and, if a session is
                ' busy, communication is stopped and the active device reopened.
                If Asap3App.Asap3MainModule.IsFormReady Then
                    Asap3App.Asap3MainModule.IsFormReady = False
                    If IsBusy Then
                        '-  fermo Asap
                        StopCommunication()
                        '-  riavvio Asap
                        OpenActiveDevice()
                    End If
                End If
            End If
        End Sub

#End Region

    End Module
End Namespace
