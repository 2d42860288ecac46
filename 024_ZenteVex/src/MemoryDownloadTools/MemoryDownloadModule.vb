' Downloads a block of device memory in chunks whose size adapts to transfer time, shows progress,
' and can save the bytes as binary or as one number per text line, then compare that file with a
' chosen compare file. DownloadMemoryWithProgress drives the loop, fetching each chunk through
' TryDownloadChunk from the first server node's communication object, then saves through
' PromptOverwriteFile and WriteBytesAsTextLines. DownloadMemory picks a default chunk limit,
' downloads without a file and copies the bytes to the caller. The save and compare folders are
' read from and written back to the device settings, so each dialog reopens in the last folder
' used.
Imports AppSession
Imports Constants
Imports MenuData
Imports UiHelpers
Imports IxneLor
Imports GallaNor
Imports LandaVik

Namespace MemoryDownloadTools
Module MemoryDownloadModule

    ''' <summary>
    ''' Writes data as decimal text, one value per line, reading valueSize bytes per value in
    ''' platform byte order; sizes 2 and 4 are signed, so bytes FF FF at size 2 give -1.
    ''' </summary>
    Public Sub WriteBytesAsTextLines(ByVal valueSize As Integer, ByVal data As Byte(), ByVal filePath As String)
        ' A size of zero writes nothing and creates no file.
        If valueSize <> 0 Then
            Try
                Dim shortValue As Short
                Dim intValue As Integer
                Dim lines As New List(Of String)

                ' The last step reads past the end when data.Length is not a multiple of
                ' valueSize, so Array.Copy throws and the error reaches the caller.
                For index As Integer = 0 To data.Length - 1 Step valueSize
                    Select Case valueSize
                        Case 2
                            Dim shortBytes(1) As Byte
                            Array.Copy(data, index, shortBytes, 0, 2)
                            shortValue = BitConverter.ToInt16(shortBytes, 0)
                            ' Str puts a leading space before non-negative numbers, which Trim
                            ' removes, so 1 is written as "1".
                            lines.Add(Str(shortValue).Trim)
                        Case 4
                            Dim intBytes(3) As Byte
                            Array.Copy(data, index, intBytes, 0, 4)
                            intValue = BitConverter.ToInt32(intBytes, 0)
                            lines.Add(Str(intValue).Trim)
                        Case Else
                            ' Any other size writes the single byte at each step. Callers in this
                            ' module pass only 1, 2 or 4.
                            lines.Add(Str(data(index)).Trim)
                    End Select
                Next
                ' Lines reach the file only after every value converts. Any error ends the method
                ' without a file and passes on to the caller.
                IO.File.WriteAllLines(filePath, lines.ToArray)
            Catch
                Throw
            End Try
        End If
    End Sub

    '---------- Memory Block Upload -----------
    Function CountUploadedMemoryBlocks() As Integer
        ' Counts the rows of the Devices table whose memory-upload flag is set; an empty table
        ' gives zero.
        Dim index, count As Integer
        Dim uploaded As Boolean

        count = 0
        For index = 0 To DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows.Count - 1
            uploaded = DeviceSetupModule.DevicesXml.DtbHaMemoryUpload(index)
            If uploaded Then
                count = count + 1
            End If
        Next

        Return count
    End Function

    Public Function TryDownloadChunk(ByVal memoryName As String, ByVal address As ULong, ByVal length As Long, ByVal commFlag As Boolean, ByRef chunk As Byte()) As Boolean
        ' A return code of exactly 1 is success; any other code is failure. The chunk array is
        ' filled by the call, with its payload starting at index 1, as the caller expects.
        If DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(commFlag, memoryName, address, length, chunk) = 1 Then
            TryDownloadChunk = True
        Else
            TryDownloadChunk = False
        End If
    End Function

    ''' <summary>
    ''' Returns True only when every chunk arrived at the requested size. The result is set at
    ''' EndDownload, so an error raised later while saving or comparing still returns True.
    ''' </summary>
    Public Function DownloadMemoryWithProgress(ByVal memoryKind As Integer, ByVal memoryName As String, ByVal startAddress As ULong, ByVal totalLength As Long, ByVal compareAfterSave As Boolean, ByVal saveAsText As Boolean, ByVal fileName As String, ByVal valueSize As Integer, ByVal maxChunkSize As Integer, ByVal commFlag As Boolean, ByRef data() As Byte, Optional ByVal silent As Boolean = False) As Boolean
        Dim result As Boolean
        Dim receivedCount As Integer
        Dim compareFiles(0) As String
        Dim compareName As String = ""
        Dim compareExtension As String = ""
        Dim answer As MsgBoxResult
        Dim chunkSize, receivedChunk As Integer
        Dim startTicks As Long
        Dim lastUpdateTicks As Long
        Dim chunkStartTicks As Long
        Dim percent As Integer
        Dim nowTicks As Long
        Dim buffer(1) As Byte
        Dim downloaded As Integer
        Dim chunkSeconds, elapsedSeconds, chunkRate, remainingSeconds, averageRate As Double
        Dim countWidth As Byte
        Dim timeWidth As Byte
        Dim rateWidth As Byte
        Dim elapsedText, chunkRateText, remainingText, averageRateText As String
        Dim progressForm As BarForm
        ' Kept because startAddress advances with each chunk, while the compare log needs the
        ' block's first address.
        Dim blockStartAddress As ULong = startAddress

        elapsedText = ""
        chunkRateText = ""
        remainingText = ""
        averageRateText = ""

        On Error GoTo DownloadError

        ' A zero chunk limit only beeps and returns False, without a message.
        If maxChunkSize = 0 Then
            Beep()
            Exit Function
        End If

        ' A non-positive length shows message 84 and returns False before any form is created.
        If startAddress < 0 Or totalLength <= 0 Then
            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 84, Nothing)
            Exit Function
        End If

        ' In silent mode no form exists, so every later use of progressForm is guarded, and Cancel
        ' cannot be checked.
        If Not silent Then
            progressForm = New BarForm("")
            progressForm.Show()
            progressForm.SetMax(100, True)
            progressForm.SetMessage("")
            progressForm.MyMessageVisibility(True) 'Abilito eventuali messaggi esterni
            progressForm.Refresh()
        End If

        My.Application.DoEvents()

        startTicks = My.Computer.Clock.TickCount

        ' Holds totalLength + 1 bytes; index 0 is unused and the payload is stored from index 1,
        ' matching the chunk layout.
        ReDim buffer(CInt(totalLength))
        ' Str adds a leading space, so a total of 1000 gives a width of 5, which right-aligns both
        ' counts in the message.
        countWidth = Len(Str(totalLength))
        timeWidth = 5
        rateWidth = 5

        ' Starts at 32 bytes, capped by the limit and the total. With a limit of 128 and 1000
        ' bytes the first chunk is 32; with 20 bytes it is 20.
        chunkSize = 32
        If chunkSize > maxChunkSize Then chunkSize = maxChunkSize
        If chunkSize = 256 Then chunkSize = 248 'EPROM fake algorithm
        If chunkSize > totalLength Then chunkSize = totalLength

        chunkStartTicks = 0
        downloaded = 0

        ' Each pass requests one chunk at startAddress. A failed call, a short chunk or a cancel
        ' jumps to EndDownload with result False.
        Do While downloaded < totalLength

            chunkStartTicks = My.Computer.Clock.TickCount

            'Se Cancel
            If Not silent Then
                ' Escape in the progress form or a pending update cancels the transfer.
                If progressForm.EscapeInProgressBar Or DeviceHelpers.IsUpdatePending Then
                    result = False
                    GoTo EndDownload
                End If
            End If

            Dim chunkData As Byte() = {}
            result = TryDownloadChunk(memoryName, startAddress, chunkSize, commFlag, chunkData)

            If Not result Then
                GoTo EndDownload
            End If

            ' UBound of a 1-based payload equals its byte count, so any chunk of a different size
            ' counts as a failed transfer.
            receivedChunk = UBound(chunkData)
            If receivedChunk <> chunkSize Then
                result = False
                GoTo EndDownload
            End If

            ' receivedCount + 1 keeps the 1-based layout, so chunks land back to back.
            Array.ConstrainedCopy(chunkData, 1, buffer, receivedCount + 1, receivedChunk)
            receivedCount = receivedCount + receivedChunk

            startAddress = startAddress + chunkSize
            downloaded = downloaded + chunkSize

            ' The Double result is rounded to an Integer and clamped at 100.
            percent = downloaded / totalLength * 100
            If percent > 100 Then
                percent = 100
            End If

            nowTicks = My.Computer.Clock.TickCount

            CommonModuleAC.SuperDebugPrint(Str(chunkSize) & Str(nowTicks - chunkStartTicks))

            ' Computed before the branch, so both rate modes share it. The elapsed value feeds the
            ' average rate below.
            elapsedSeconds = (nowTicks - startTicks) / 1000
            elapsedText = Right(Space(timeWidth) & StringModule.NUM_to_STRINGA_decimali(elapsedSeconds, 1), timeWidth) & " s"

            chunkSeconds = (nowTicks - chunkStartTicks) / 1000
            ' Chunks of 4096 bytes or more show the rate of this chunk alone; smaller ones show
            ' the average since the start.
            If chunkSize >= &H1000 Then
                If chunkSeconds > 0 Then
                    chunkRate = chunkSize / 1024 / chunkSeconds
                    chunkRateText = Right(Space(rateWidth) & StringModule.NUM_to_STRINGA_decimali(chunkRate, 1), rateWidth) & " Kb/s"
                Else
                    chunkRate = 0
                    chunkRateText = "- Kb/s"
                End If

                If downloaded >= totalLength Or downloaded = 0 Then
                    remainingSeconds = 0
                Else
                    ' Extrapolates from this chunk: 4096 bytes in 0.5 s with 8192 bytes left gives
                    ' 1.0 s.
                    remainingSeconds = chunkSeconds / chunkSize * (totalLength - downloaded)
                End If
                remainingText = Right(Space(timeWidth) & StringModule.NUM_to_STRINGA_decimali(remainingSeconds, 1), timeWidth) & " s"

                If Not silent Then
                    ' lastUpdateTicks starts at zero, so the first pass always updates; after that
                    ' the form refreshes at most every 250 ms.
                    If nowTicks - lastUpdateTicks > 250 Then
                        progressForm.UpdateNumber(percent, -1)
                        progressForm.SetMessage(Right(Space(countWidth) & Str(downloaded), countWidth) & " / " & Right(Space(countWidth) & Str(totalLength), countWidth) & vbCrLf & chunkRateText & "   " & elapsedText & "  " & remainingText)
                        lastUpdateTicks = nowTicks
                    End If
                End If
            Else
                If elapsedSeconds > 0 Then
                    averageRate = downloaded / 1024 / elapsedSeconds
                    averageRateText = Right(Space(rateWidth) & StringModule.NUM_to_STRINGA_decimali(averageRate, 1), rateWidth) & " Kb/s"
                Else
                    averageRate = 0
                    averageRateText = "- Kb/s"
                End If

                If downloaded >= totalLength Or downloaded = 0 Then
                    remainingSeconds = 0
                Else
                    ' Extrapolates from the average: 2000 bytes in 4 s with 1000 left gives 2.0 s.
                    remainingSeconds = elapsedSeconds / downloaded * (totalLength - downloaded)
                End If
                remainingText = Right(Space(timeWidth) & StringModule.NUM_to_STRINGA_decimali(remainingSeconds, 1), timeWidth) & " s"

                If Not silent Then
                    If nowTicks - lastUpdateTicks > 250 Then
                        progressForm.UpdateNumber(percent, -1)
                        progressForm.SetMessage(Right(Space(countWidth) & Str(downloaded), countWidth) & " / " & Right(Space(countWidth) & Str(totalLength), countWidth) & vbCrLf & averageRateText & "   " & elapsedText & "  " & remainingText)
                        lastUpdateTicks = nowTicks
                    End If
                End If
            End If

            My.Application.DoEvents()

            ' A chunk under 250 ms doubles the next size, one over 500 ms halves it (never below
            ' 1), and anything in between keeps it.
            If nowTicks - chunkStartTicks < 250 Then
                chunkSize = chunkSize * 2
            ElseIf nowTicks - chunkStartTicks > 500 Then
                chunkSize = chunkSize / 2
                If chunkSize < 1 Then chunkSize = 1
            End If

            ' Applied after resizing, so doubling runs 32, 64, 128, 248, 512, 1024 and halving
            ' from 512 gives 248. Both substitutions happen before the cap below.
            If chunkSize = 256 Then chunkSize = 248 'EPROM fake algorithm
            If chunkSize = 496 Then chunkSize = 512 'EPROM fake algorithm

            If chunkSize > maxChunkSize Then chunkSize = maxChunkSize

            ' Trims the last chunk to what is left: 1000 total, 960 done and 64 planned gives 40,
            ' so the loop ends exactly at totalLength.
            If downloaded + chunkSize > totalLength Then chunkSize = totalLength - downloaded
        Loop

        ' Shows 100% and holds it for 300 ms so the final count is visible before the form closes.
        If Not silent Then 'sia se ho specificato la path di salvataggio file sia se no...vado avanti sempre,  x vedere l'ultima percentuale.
            progressForm.UpdateNumber(100, -1)
            progressForm.SetMessage(Right(Space(countWidth) & Str(downloaded), countWidth) & " / " & Right(Space(countWidth) & Str(totalLength), countWidth) & "   " & averageRateText & "   " & elapsedText & "  0")

            My.Application.DoEvents()

            Threading.Thread.Sleep(300)
        End If

        ' Copies the payload out of its 1-based buffer into a 0-based array of exactly the bytes
        ' received.
        ReDim data(receivedCount - 1)
        Array.ConstrainedCopy(buffer, 1, data, 0, receivedCount)

EndDownload:
        ' Every path through here closes the form, including a cancel or a failed chunk.
        If Not progressForm Is Nothing Then
            progressForm.Close() : progressForm.Dispose()
        End If
        ' A failure shows message 85 and skips saving entirely.
        DownloadMemoryWithProgress = result
        If Not result Then
            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 85, Nothing)
            Exit Function
        End If

        ' An empty file name ends after the download; DownloadMemory relies on this to skip all
        ' dialogs.
        If fileName = "" Then
            Exit Function
        End If

        ' The default path comes from the last folder saved by PromptOverwriteFile.
        Dim folder As String = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryDownload", "Path", False)
        Dim extension As String = "XXX"
        Dim filePath As String
        If fileName <> "" Then
            filePath = folder & "\" & fileName & "." & extension
        Else
            filePath = folder & "\" & "" & "." & extension
        End If

        Do

            System.Windows.Forms.Application.DoEvents()
            ' Loops until the user cancels the dialog, cancels the overwrite prompt, or accepts
            ' the path. Answering No reopens the dialog.
            If DialogModule.SalvaFile(My.Forms.frmMDI, filePath, MenuItems.GetOpenFileMenuItem("SAVE_MEMORYBLOCK_TITLE", "STANDARD_SAVE"), fileName, "bin", "", folder, False) Then
                System.Windows.Forms.Application.DoEvents()

                filePath = Trim(filePath)
                answer = PromptOverwriteFile(filePath)

                ' PromptOverwriteFile returns Yes when the file does not exist, so a new name
                ' exits at once.
                Select Case answer
                    Case MsgBoxResult.Cancel
                        filePath = ""
                        Exit Do
                    Case MsgBoxResult.Yes
                        Exit Do
                End Select

            Else
                System.Windows.Forms.Application.DoEvents()
                filePath = ""
                Exit Do
            End If
        Loop

        If filePath <> "" Then
            Dim written As Boolean = False

            ' Text output is used only for value sizes 1, 2 and 4; any other size, or binary mode,
            ' writes the raw bytes.
            If saveAsText Then 'Binary file is effective input file format
                Select Case valueSize
                    Case 1, 2, 4
                        WriteBytesAsTextLines(valueSize, data, filePath)
                        written = True
                End Select
            End If
            If Not written Then 'Non > da luogo ad uscita binario convertito in array nativo con larghezza voluta

                IO.File.WriteAllBytes(filePath, data)

            End If

            ' Asks for a compare file, saves its folder, then logs differences using the block's
            ' original start address.
            If compareAfterSave Then

                'Significa che devo anche salvare il file compare
                folder = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryDownload", "Compare", False) 'Recupero Path
                If DialogModule.ApriFile(My.Forms.frmMDI, compareFiles, MenuItems.GetOpenFileMenuItem("OPEN_COMPARE_TITLE", "STANDARD_OPEN"), "", "CMP", folder, "", False) Then 'Recupero e modifico nome e path del file
                    FileModule.Split_FileName_Into_Parts(compareFiles(0), folder, compareName, compareExtension)
                    DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryDownload", "Compare", folder, False, False)

                    ' A mismatch shows message 87 and a match message 88, both ending the
                    ' function.
                    If Not AppUtilities.CompareFilesAndLogDifferences(blockStartAddress, filePath, compareFiles(0)) Then
                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 87, Nothing)
                        Exit Function
                    Else
                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 88, Nothing)
                        Exit Function
                    End If
                Else
                    ' Cancelling the compare dialog shows message 86 but keeps the saved file.
                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 86, Nothing)
                End If
            End If

        End If

SaveDone:
        Exit Function

' Any runtime error, including one rethrown from WriteBytesAsTextLines, closes the form, shows the
' error text and exits through SaveDone.
DownloadError:
        If Not progressForm Is Nothing Then
            progressForm.Close() : progressForm.Dispose()
        End If
        AppUtilities.ShowMessageBox(My.Forms.frmMDI, "Errore: " & Err.Description, MsgBoxStyle.OkOnly, "")
        Resume SaveDone
        Resume Next

    End Function

    '------------------ segnalazione file esistente per MIU -----------------
    Public Function PromptOverwriteFile(ByRef filePath As String) As MsgBoxResult
        Dim name As String = ""
        Dim folder As String
        Dim extension As String = ""

        Dim answer As MsgBoxResult

        '//----------- qUI PER SCRIVERE NEL DB I DATI AL CAMBIO PATH

        folder = ""
        answer = MsgBoxResult.Yes
        ' The folder is stored before any prompt, so even a cancelled overwrite keeps the new
        ' folder for the next save dialog.
        FileModule.Split_FileName_Into_Parts(filePath, folder, name, extension)
        'Salvo la nuova path big dei tecnici..

        DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, "MemoryDownload", "Path", folder, False, False)

        Dim messaggio() As String = {Environment.NewLine & name}
        ' Only an existing file prompts, with No as the default button and the file name in the
        ' message.
        If IO.File.Exists(filePath) Then
            answer = AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton2, 25, messaggio)
        End If
        PromptOverwriteFile = answer
    End Function

#Region "WinCeHAX"
    ''' <summary>
    ''' Downloads into data without a progress form of its own, a file or a compare; failures have
    ''' already shown message 85 inside DownloadMemoryWithProgress.
    ''' </summary>
    Public Function DownloadMemory(ByVal memoryName As String, ByVal startAddress As ULong, ByVal length As Long, ByVal maxChunkSize As Integer, ByVal memoryKind As Integer, ByRef progressIndicator As ProgressBar, ByRef data As Byte(), Optional ByVal silent As Boolean = False) As Boolean
        DownloadMemory = False

        On Error GoTo DownloadError

        ' A non-positive limit defaults to 1024 for blocks over 4096 bytes and 128 otherwise.
        If maxChunkSize <= 0 Then
            If length > 4096 Then
                maxChunkSize = 1024
            Else
                maxChunkSize = 128
            End If
        End If

        Dim received() As Byte = {}
        If DownloadMemoryWithProgress(memoryKind, memoryName, startAddress, length, False, False, "", 0, maxChunkSize, True, received, silent) Then 'File_Format Binary, attiva_Compare Off, path Ignota, Istanza D'uscita Non associata a Disco (Compare non attivo)
            ' On success exactly length bytes were received, since every chunk's size was checked,
            ' so the copy fills data completely.
            ReDim data(length - 1)
            Array.ConstrainedCopy(received, 0, data, 0, length)
            DownloadMemory = True
        End If

End_function:
        Exit Function
' Shows message 35 with the error number and returns False.
DownloadError:
        Dim errorArgs(0) As String
        errorArgs(0) = Str(Err.Number)
        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 35, errorArgs)
        Dim fileNumber As Integer = 0
        If fileNumber > 0 Then
            FileClose(fileNumber)
        End If
        Resume End_function
        Resume Next

    End Function

#End Region

End Module
End Namespace
