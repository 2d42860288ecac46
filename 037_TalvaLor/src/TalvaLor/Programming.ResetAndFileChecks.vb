' Resets an ECU by writing a command word to a reset address taken from the device's memory map
' and reading back the reply. It also checks the integrity of HDP/CRP files (additive checksum)
' and HDR/CPT files (header checksum), parses four-part version strings, and runs an external
' program while keeping the UI responsive. _externalProcess and _isExternalRunning are shared
' between ProgramExecProcess, its Exited handler and Dispose. ProgramExecProcess clears
' _externalProcess when it finishes, so Dispose only has to stop a process that is still being
' awaited. Dispose also waits briefly for _progressBar and ProgrammingForm before disposing them,
' then raises Freed.
Imports GallaNor.TimeModule
Imports VallaLin
Imports GallaNor.StringModule
Imports GallaNor.EvneZa
Imports GallaNor.BinModule
Imports GallaNor.CRCTable16
Imports LandaVik.VersionModule
Imports System.IO
Imports System.Windows.Forms
Imports Remotable32AgentInterface
Imports GallaNor.FunctionModule
Imports GallaNor
Imports ECTDbClassLibrary
Imports BitRateDisplay

Namespace TalvaLor
	Partial Public Class Programming
		Implements IDisposable


		Private Function ParseVersion(b As String, ByRef d As Boolean) As ECTVersion
			Dim version As New ECTVersion
			If (b = "") Then
				d = True
			Else
				Dim index As Integer = 0
				Dim parts As String() = Split(b, ".")
				' "1.2.3" has three parts, so the default version is returned untouched.
				If parts.Length <> 4 Then d = True : Return version
				For Each elem As String In parts
					If Not IsNumeric(elem) Then d = True : Exit For
					' Rejects parts that IsNumeric accepts but whose integer conversion differs
					' from their plain numeric value.
					If CInt(elem) <> Val(elem) Then d = True : Exit For
					Select Case index
						Case 0
							version.Major = CInt(elem)
						Case 1
							version.Minor = CInt(elem)
						Case 2
							version.Build = CInt(elem)
						Case 3
							version.Revision = CInt(elem)
					End Select
					index += 1
				Next
			End If
			Return version
		End Function

		''' <summary>
		''' Resetta l'ecu 
		''' </summary>
		''' <param name="owner">Form sul quale si attiva ProgressForm</param>
		''' <param name="silent">se True non mostra messaggi</param>
		Public Function Reset_ECU_euro12_type(owner As System.Windows.Forms.Form, silent As Boolean, NomeCompletoDeviceTarget As String, deviceDataset As DataSet, databaseIsEncrypted As Boolean) As MEMORYINTERFACEERRORS_enum
			' Reset sequence: resolve the device, find the reset address in the first APP
			' calibration row, write the command, read back the echo, write 0, then poll until the
			' ECU answers again. A missing reset column or an empty reset address counts as
			' NoError, because nothing needs resetting.
			Dim startTick As Long
			Dim readCount As Integer
			Dim readValue As ULong
			Dim result As MEMORYINTERFACEERRORS_enum = MEMORYINTERFACEERRORS_enum.UnhandledProgrammingError
			Dim ctrlWin As New CtrlWinClass
			Dim resetColumnName As String
			Dim resetCommand As UShort
			Dim readData As Byte() = New Byte() {}
			resetColumnName = "XA_ResetECUAddress"

			Dim NomeCorrDevice = ""
			Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(
				_remoteAgent, _devicesXml, _communication, DeviceList, False, False, False, False, deviceDataset, databaseIsEncrypted,
				NomeCompletoDeviceTarget, NomeCorrDevice)
			ctrlWin.DbMisBasePuro_set(NomeCorrDevice)

			Dim versioneApplicativo = _communication.DevIDVAR(NomeCorrDevice).CpVersion
			Dim TavolaMemoryMap As DataTable = deviceDataset.Tables("MemoryMap")
			Dim CalsToDownload() As DataRow = New DataRow() {}

			Dim calTypeCount As ECTDbClassLibrary.CalibrationTypeCount = Nothing
			' Fills CalsToDownload with the APP-category rows of MemoryMap. Only row 0 is used
			' below.
			_devicesXml.RicavaInsiemi_download_upload_editable_exportable(deviceDataset.Tables("MemoryMap"), LandaVik.LorneNex.SoftwareCategory.APP, "", CalsToDownload, calTypeCount)

			If CalsToDownload.Length = 0 Then
				If Not silent Then
					Call Filtered_Gestione_MsgBox(owner, _commonMenu,
												  _commonMenu, LanguageCode, MsgBoxStyle.OkOnly,
												  ECTLingue.ID.UNABLE_TO_DISPLAY_THE_UPLOAD_DIAL, Nothing)
				End If
				' No APP calibration row means the device database cannot describe the target.
				result = MEMORYINTERFACEERRORS_enum.TheTargetDeviceDatabaseIsCorruptedOrNeedsUpdating
				Return result
			End If

			If Not TavolaMemoryMap.Columns.Contains(resetColumnName) Then ' se la colonna non è prevista
				If Not silent Then
					Call Filtered_Gestione_MsgBox(owner, _commonMenu,
												  _commonMenu, LanguageCode, MsgBoxStyle.OkOnly,
												  ECTLingue.ID.RESET_ADDRESS_COLUMN_DOES_NOT_EXIST, New String() {resetColumnName, TavolaMemoryMap.TableName})
				End If
				result = MEMORYINTERFACEERRORS_enum.NoError
				Return result
			Else
				If CStr(CalsToDownload(0)(resetColumnName)) = "" Then ' se l'indirizzo non è impostato
					If Not silent Then
						Call Filtered_Gestione_MsgBox(owner, _commonMenu,
													  _commonMenu, LanguageCode, MsgBoxStyle.OkOnly,
													  ECTLingue.ID.RESET_ADDRESS_NOT_SPECIFIED,
													  New String() {resetColumnName, TavolaMemoryMap.TableName})
					End If
					result = MEMORYINTERFACEERRORS_enum.NoError
					Return result
				Else
					' calcola l'indirizzo della variabile che vuole scaricare
					ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(UseExtendedAddressing) =
						_communication.IndirizzoSToAssolutoDaContenuto(UseExtendedAddressing, NomeCorrDevice, "", "", CStr(CalsToDownload(0)(resetColumnName)),
																	   ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(UseExtendedAddressing))

					If Not ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(UseExtendedAddressing).IsOK Then ' se non la ha individuata per quell'ecu
						If Not silent Then
							_communication.MessaggioProblemaComunicazione(NomeCorrDevice, _commonMenu, CommErrorCode,
																		  VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_Reset_Address", LanguageCode, Nothing),
																		  False)
						End If
						result = MEMORYINTERFACEERRORS_enum.UnableToGetSetupCalibrationResetAddress
						Return result					' se non la individua esce dal menu
					End If

					resetCommand = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati
					' Writes the reset command to the resolved address using the device's byte
					' order.
					Call _communication.WriteCAN_numero_versioni(NomeCorrDevice,
																 ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(UseExtendedAddressing).ReadOnlyAddressValue,
																 CULng(resetCommand), ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(UseExtendedAddressing), _communication.DevIDVAR(NomeCorrDevice).LSBMSB)
					' The 200 ms pause gives the ECU time to act on the command before it is read
					' back.
					Call GallaNor.TimeModule.msPause(200)

					Call _communication.SCO_ReadDataCAN(UseExtendedAddressing, NomeCorrDevice, ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(UseExtendedAddressing).ReadOnlyAddressValue,
														ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(UseExtendedAddressing), readCount, readValue, readData)
					' Success needs at least three bytes back, with byte 2 equal to the command
					' plus 128; for example, a command of 5 must come back as 133.
					If readData IsNot Nothing AndAlso readData.Length > 2 AndAlso readData(2) = resetCommand + 128 Then
						If Not silent Then
							Call Filtered_Gestione_MsgBox(owner, _commonMenu,
														  _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, ECTLingue.ID.RESET_DONE, Nothing)
						End If
						result = MEMORYINTERFACEERRORS_enum.NoError
					Else
						If Not silent Then
							Call Filtered_Gestione_MsgBox(owner, _commonMenu,
														  _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, ECTLingue.ID.UNABLE_TO_RESET_THE_ECU, Nothing)

						End If
						result = MEMORYINTERFACEERRORS_enum.UnableToResetECU
					End If
					' e rimuove il tester dalla sessione.
					resetCommand = 0
					' Writing 0 clears the command. This happens whatever the readback showed.
					Call _communication.WriteCAN_numero_versioni(NomeCorrDevice,
																 ctrlWin.VarAddressAndSize.VarSource.FullAddressProperty(UseExtendedAddressing).ReadOnlyAddressValue,
																 CULng(resetCommand), ctrlWin.VarAddressAndSize.VarSource.VariableDesignedSize(UseExtendedAddressing), _communication.DevIDVAR(NomeCorrDevice).LSBMSB)


					' attende il completamento del reset
					System.Threading.Thread.Sleep(1000)

					' Polls the static table start address until the ECU responds or 5000 ms pass.
					' Timing out does not change result, which reflects only the readback.
					startTick = Environment.TickCount
					Do While Not _communication.SCO_get_indirizzo_inizio_tab_statica(UseExtendedAddressing, NomeCorrDevice, False, True).IsOK
						If Environment.TickCount - startTick >= 5000 Then
							Exit Do
						End If
					Loop
					Return result
				End If
			End If
		End Function

		Public Function Determina_titolo_filedialog(ID As String, IDDefault As String) As String
			' Reads the text for ID from the "CmdOpenFile" entry of the application menu in the
			' current language, passing IDDefault along.
			Return GetMenuItem(_applicationMenu, "CmdOpenFile", LanguageCode, ID, IDDefault, Nothing, False)
		End Function

		Public Function Lingua_abbreviata(numero As Integer) As String
			' Language 0 maps to "it"; every other number, negatives included, maps to "en".
			Select Case numero
				Case 0
					Return "it"
				Case Else
					Return "en"
			End Select
		End Function

		''' <summary>
		''' esegue una app esterna
		''' </summary>
		''' <param name="FileName">nome dell'app esterna</param>
		''' <param name="CommandLine">parametri con cui chiamare l'app esterna</param>
		''' <returns>valore di ritorno dell'app</returns>
		Public Function ProgramExecProcess(FileName As String,
										   Optional ByVal CommandLine As String = "") As Integer
			' The program's own folder becomes its working directory, so relative paths inside it
			' resolve next to the executable.
			Dim workingDirectory As String = My.Computer.FileSystem.GetFileInfo(FileName).DirectoryName
			_externalProcess = New Process
			_externalProcess.StartInfo.WorkingDirectory = workingDirectory
			_externalProcess.StartInfo.FileName = FileName
			_externalProcess.StartInfo.Arguments = CommandLine
			_externalProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
			' Start returns False when no new process was started; Risultato then stays 1 and
			' nothing is waited on.
			Dim UserExitedApp As Boolean = _externalProcess.Start
			Dim Risultato As Integer = 1
			If UserExitedApp Then
				' The flag is cleared before the handler is attached; OnProcessExited sets it to
				' True when the process ends.
				_isExternalRunning = False
				AddHandler _externalProcess.Exited, AddressOf OnProcessExited
				_externalProcess.EnableRaisingEvents = True
				' Pumps messages every 100 ms so the form stays responsive. There is no timeout:
				' the loop ends only when Exited fires, and other UI events can run in between.
				Do
					System.Threading.Thread.Sleep(100)
					System.Windows.Forms.Application.DoEvents()
				Loop While Not _isExternalRunning
				' ExitCode is read only after Exited has fired, when it is available.
				Risultato = _externalProcess.ExitCode

				RemoveHandler _externalProcess.Exited, AddressOf OnProcessExited

				If Not _externalProcess.HasExited Then
					_externalProcess.Kill()
				End If
				_externalProcess.Close()
				_externalProcess.Dispose()
				' Clearing the field stops Dispose from acting on a process that has already been
				' handled.
				_externalProcess = Nothing
			End If
			Return Risultato
		End Function

		Private Sub OnProcessExited(sender As Object, e As EventArgs)
			' Runs on the Exited event and releases the wait loop in ProgramExecProcess.
			_isExternalRunning = True
		End Sub

		''' <summary>
		''' Cleanup runs only on the first call. Freed is still raised and disposed set on every
		''' call. Each of the three blocks swallows its own exceptions, so a failure in one does not
		''' stop the others.
		''' </summary>
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not disposed Then
				If _externalProcess IsNot Nothing Then
					Try
						If Not _externalProcess.HasExited Then
							' Asks the running program's main window to close by posting a
							' message, then waits about 1000 ms while pumping messages before
							' killing it.
							PostMessageA(_externalProcess.MainWindowHandle, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, 0, 0)
							Dim processTick As Long = My.Computer.Clock.TickCount
							Do
								System.Windows.Forms.Application.DoEvents()
							Loop Until _externalProcess.HasExited Or My.Computer.Clock.TickCount - processTick > 1000
							If Not _externalProcess.HasExited Then _externalProcess.Kill()
						End If
						_externalProcess.Close()
						_externalProcess.Dispose()
						_externalProcess = Nothing
					Catch ex As Exception
					End Try
				End If
				Try
					If _progressBar IsNot Nothing Then
						Dim barTick As Long = My.Computer.Clock.TickCount
						' Gives other code up to about 1000 ms, via message pumping, to clear
						' _progressBar itself; it is disposed here only if still set.
						Do
							System.Windows.Forms.Application.DoEvents()
						Loop Until _progressBar Is Nothing Or My.Computer.Clock.TickCount - barTick > 1000
						If _progressBar IsNot Nothing Then _progressBar.Dispose()
					End If
				Catch ex As Exception
				End Try
				Try
					If ProgrammingForm IsNot Nothing Then
						Dim formTick As Long = My.Computer.Clock.TickCount
						' Same bounded wait for ProgrammingForm before disposing it directly.
						Do
							System.Windows.Forms.Application.DoEvents()
						Loop Until ProgrammingForm Is Nothing Or My.Computer.Clock.TickCount - formTick > 1000
						If ProgrammingForm IsNot Nothing Then ProgrammingForm.Dispose()
					End If
				Catch ex As Exception
				End Try
			End If
			RaiseEvent Freed()
			disposed = True
		End Sub

		Public Function HDP_Or_CRP_IsWellFormed(nomeCompletoFileBinario As String) As Boolean
			' Delegates to Check_HDP_CRP, which returns False on any read or format problem.
			Return Check_HDP_CRP(nomeCompletoFileBinario)
		End Function

		''' <summary>
		''' Checks a header of 64 bytes whose last two bytes, read little-endian at offset 62, must
		''' equal Hdr_cpt_checksum over bytes 0 to 61. A file shorter than 64 bytes, or any
		''' exception, gives False.
		''' </summary>
		Public Function HDR_Or_CPT_IsWellFormed(NomeCompletoFileBinario As String) As Boolean
			Dim isWellFormed As Boolean = False

			Try
				Dim header As Byte() = Nothing
				Dim headerLength As Integer

				' loads the HydBinFileBuffer
				Using hybrid As New HybridData(NomeCompletoFileBinario)
					' load the first 64 bytes. No check on the HydBinFileBuffer length needed
					headerLength = Math.Min(64, hybrid.Buffer.Length)
					' For an empty buffer headerLength is 0 and this creates an empty array, so
					' the length test below fails.
					ReDim header(headerLength - 1)
					Array.Copy(hybrid.Buffer, 0, header, 0, headerLength)
				End Using
				If header.Length >= 64 Then

					Dim checksumRead As UShort = BitConverter.ToUInt16(header, 62)
					' Cutting the header to 62 bytes leaves the stored checksum out of its own
					' calculation.
					Array.Resize(header, 62)

					isWellFormed = TorriRix.Crc.Hdr_cpt_checksum(header) = checksumRead
				End If
			Catch
			End Try

			Return isWellFormed
		End Function

		''' <summary>
		''' Expected layout: an Int32 block count N, then N pairs of Int32 start and length, and a
		''' trailing UInt16 checksum equal to the low 16 bits of the sum of every byte before it.
		''' Any exception, including a negative N that cannot size the arrays, returns False.
		''' </summary>
		Public Function Check_HDP_CRP(ByVal FileName As String) As Boolean
			Dim bResult As Boolean = True
			Try
				Dim Conta As Integer
				Dim addr As Integer
				Dim FileLen As Integer
				' estrae dal file le seguenti informazioni:
				' checksum bin
				' checksum file bin
				Using bin As New FileStream(FileName, FileMode.Open, FileAccess.Read)
					bin.Position = 0
					addr = 0
					FileLen = CInt(bin.Length)
					' read number of calibration blocks
					Dim nCalBlock As Integer
					nCalBlock = Me.ReadInt32(bin)
					' Len of an Integer is 4, so each field moves the read position forward by
					' four bytes.
					addr = addr + Len(nCalBlock)
					bin.Position = addr
					Dim LengthCrc(nCalBlock - 1) As Integer
					Dim StartAddrCrc(nCalBlock - 1) As Integer
					Dim lastBlock As Integer = nCalBlock - 1
					' With no block declared, no length or checksum test runs and the result is
					' False.
					bResult = lastBlock >= 0
					If bResult Then
						' READ ALL THE CALIBRATION FILE CRC STARTING ADDR AND LENGTH
						For Conta = 0 To lastBlock
							' 1. calibration block start addr in HydBinFileBuffer
							StartAddrCrc(Conta) = Me.ReadInt32(bin)
							addr = addr + Len(StartAddrCrc(Conta))
							bin.Position = addr
							' 2. calibration block length 
							LengthCrc(Conta) = Me.ReadInt32(bin)
							addr = addr + Len(LengthCrc(Conta))
							' mette il puntamento nel file sul prossimo blocco di calibrazione
							bin.Position = addr
						Next Conta
						' Only the last block sets the expected size; the earlier pairs are read
						' just to move past them. Example: N = 1, start 12, length 100 requires a
						' 114-byte file with its checksum at offset 112.
						Dim expectedBinLen As Integer = StartAddrCrc(lastBlock) + LengthCrc(lastBlock) + 2
						If FileLen <> expectedBinLen Then
							bResult = False
							Return bResult
						End If
						' legge il checksum del rom file
						bin.Position = expectedBinLen - 2
						Dim checksumRead As UShort = Me.ReadUInt16(bin)
						' legge tutto il file a parte gli ultimi 2 bytes
						Dim binContent(0 To expectedBinLen - 2 - 1) As Byte
						bin.Position = 0
						bin.Read(binContent, 0, binContent.Length)
						Dim csTot As Integer
						csTot = 0
						For Conta = 0 To binContent.Length - 1
							csTot = csTot + binContent(Conta)
						Next
						' The low two bytes of the sum are its value mod 65536; a sum of 70000
						' must match a stored 4464.
						Dim crcCalculated As UShort = BitConverter.ToUInt16(BitConverter.GetBytes(csTot), 0)
						bResult = checksumRead = crcCalculated
					End If

				End Using

			Catch ex As Exception
				bResult = False
			End Try

			Return bResult
		End Function

		''' <summary>
		''' Reads a little-endian value and advances the stream. A short read returns 0, the
		''' function's default, so the caller cannot tell it from a stored zero.
		''' </summary>
		Private Function ReadInt16(ByVal FileStrm As FileStream) As Int16
			Dim buffer(1) As Byte
			If FileStrm.Read(buffer, 0, 2) = 2 Then
				Return BitConverter.ToInt16(buffer, 0)
			End If
		End Function

		''' <summary>
		''' Same 0-on-short-read behaviour as ReadInt16, unsigned.
		''' </summary>
		Private Function ReadUInt16(ByVal FileStrm As FileStream) As UInt16
			Dim buffer(1) As Byte
			If FileStrm.Read(buffer, 0, 2) = 2 Then
				Return BitConverter.ToUInt16(buffer, 0)
			End If
		End Function

		''' <summary>
		''' ReadInt32 reads the block count and block table in Check_HDP_CRP; a short read yields 0.
		''' </summary>
		Private Function ReadInt32(ByVal FileStrm As FileStream) As Integer
			Dim buffer(3) As Byte
			If FileStrm.Read(buffer, 0, 4) = 4 Then
				Return BitConverter.ToInt32(buffer, 0)
			End If
		End Function

		''' <summary>
		''' Same 0-on-short-read behaviour, unsigned 32-bit.
		''' </summary>
		Private Function ReadUInt32(ByVal FileStrm As FileStream) As UInt32
			Dim buffer(3) As Byte
			If FileStrm.Read(buffer, 0, 4) = 4 Then
				Return BitConverter.ToUInt32(buffer, 0)
			End If
		End Function

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			' The work is done in Dispose(Boolean), so finalization is suppressed.
			GC.SuppressFinalize(Me)
		End Sub

		Public Function ExternalDisposed() As Boolean
			' True once Dispose has run to its end, letting callers holding this object see that
			' it is released.
			Return disposed
		End Function

		''' <summary>
		''' Eight Short fields in the order of the Win32 SYSTEMTIME layout.
		''' </summary>
		Public Structure SYSTEMTIME
			Public wYear As Short
			Public wMonth As Short
			Public wDayOfWeek As Short
			Public wDay As Short
			Public wHour As Short
			Public wMinute As Short
			Public wSecond As Short
			Public wMilliseconds As Short

			Public Shared Operator =(left As SYSTEMTIME, right As SYSTEMTIME) As Boolean
				' ValueType.Equals compares all eight fields, so two values are equal only when
				' every field matches.
				Return left.Equals(right)
			End Operator

			Public Shared Operator <>(left As SYSTEMTIME, right As SYSTEMTIME) As Boolean
				Return Not left = right
			End Operator
		End Structure

		Public Delegate Sub FreedEventHandler()

		Public Structure Instruction
			Public CommandID As String
			Public Parameters As String()
			Public Stage As String
		End Structure

		''' <summary>
		''' Zero is success under three names. 100xx codes cover input files and XML, 102xx
		''' communication, 103xx general and pseudo-programmer problems, and 104xx memory-interface
		''' operations. The reset routine returns NoError, 10302, 10408 or 10409.
		''' </summary>
		Public Enum MEMORYINTERFACEERRORS_enum
			NoError = 0
			MEMINTERR_NONE_OK = NoError				' the memory interface's (024) names of no error
			NO_ERROR = NoError
			' XML file Variable list or TestSteps Parsing Errors

			XMLParsingError = 10001						' unable to parse a file: ex document mal-formed.
			MissingAssignmentElementsError = 10002		' missing a subelement that specifies the specific assignment (testpsetup, Benchjob,...)
			AmbiguityBetweenProgrammingDownloading = 10003	' the flash action unambigously specifies the action type: program, read or ambiguos
			MissingTargetOrSourceDevice = 10004			' no upload or download envdevice setup
			InvalidTargetDevice = 10005					' invalid DNO_in_TEST name
			InvalidSourceDevice = 10006					' invalid DNO_in_TEST name
			UnableToReadDataFromMemoryMap = 10007		' NOT Used: 10008
			TargetCalibrationFileWasNotDeclared = 10009	' HYDRAULIC & ELECTRONIC -The input xml file doesn't include a calibration file.

			MissingFileNames = 10010					' Missing upload, DownloadCalibrationFile, DownloadBINFile, DownloadHDPFile
			BINFileDoesNotExist = 10011
			CalibrationFileDoesNotExist = 10012
			Incorrect0basedCalibrationIndex = 10013		' Incorrect calibration index
			WrongBINFileSyntax = 10014
			WrongCalibrationFileSyntax = 10015
			WrongCalibrationType = 10016
			WrongEfinetExchangeFilesFlag = 10017
			UnableToConvertCalibrationToByteArray = 10018
			UnableToCreateHDROrCPTFromCalibration = 10019
			UnableToCreateHDROrCPTFromBinaryFile = 10020
			WrongEnvironmentVariableSyntax = 10021
			InputProgrammingInstructionsXMLFileDoesNotExist = 10031
			InputVariableListXMLFileDoesNotExist = 10032
			UnableToHandleTemporaryFile = 10033

			VariableListXMLError = 10100				' the error is in the XML file 
			' CommunicationSerial issues
			CommunicationError = 10200
			UnhandledProgrammingError = 10300			' any other problem 
			UnableToLockCommunicationServer = 10301

			TheTargetDeviceDatabaseIsCorruptedOrNeedsUpdating = 10302


			PseudoProgrammerIsNotInstalled = 10310
			PseudoProgrammerIsAlreadyRunning = 10311
			UnexpectedExtensionForPseudoProgrammerProgramming = 10312
			TheExternalApplicationToFlashTheFileDoesNotExist = 10313
			PseudoProgrammerIsObsoleteAndNeedsToBeReinstalled = 10314
			BinGenError = 10315				' Start: 10315 Fine: 10349
			UnexpectedFormatForPseudoProgrammerProgramming = 10316

			UnableToCreate_HDR_Or_CPT_OutputFileInReadMode = 10400
			UnableToGetCalibrationAddress = 10401
			UnableToGetCalibrationSize = 10402
			UnableToGetPasswordAddress = 10403
			UnableToValidatePassword = 10404
			UnableToReadCalibrationData = 10405
			UnableToWriteCalibrationData = 10406
			UnableToAccessProtectedCalibrationMemoryArea = 10407
			UnableToResetECU = 10408
			UnableToGetSetupCalibrationResetAddress = 10409
			UnableToSaveCalibrationDataToFile = 10410
			UnableToCalculateCalibrationChecksum = 10411
			UnableToFindDescriptorForCalibration = 10412
		End Enum

	End Class
End Namespace
