' Runs one XML programming script in three stages that share a single OperationResult, and each
' stage runs only while its ReturnCode is still 0. ApplyXmlDictionary first rewrites the script
' file in place by replacing placeholder names with values from a dictionary file. It has to run
' before LoadAssignments, which then reads the rewritten file and turns its Assignments and
' Instructions tables into a ScriptParameters object, an instruction array and a ScriptTarget.
' RunScript then takes one of three paths from that target and those fields: it exports a map or
' firmware file, programs the device through DeviceGridSelection.RunOmniProgram, or transfers a
' calibration for a source device. LoadAssignments also sets DeviceSetupModule.CrpOutputEnabled,
' which the export path later reads.
Imports System.Data
Imports GallaNor
Imports LandaVik.LorneNex
Imports LandaVik
Imports TalvaLor.Programming
Imports System.IO
Imports System.Security
Imports ECTDbClassLibrary
Imports AppSession
Imports Constants
Imports DeviceTools
Imports EctClientSupport
Imports UiHelpers
Imports CalibrationTransfer
Imports EcuInterfaceControl

Namespace ProgrammingScripts
Partial Module ScriptRunner

    ''' <summary>
    ''' Carries the outcome of one script run through every stage. ReturnCode 0 means no check has
    ''' failed so far, and any other value is a numeric status set by the stage that stopped.
    ''' ErrorText collects messages and paths for the caller.
    ''' </summary>
    Public Class OperationResult

        Public ReturnCode As Integer = 0
        Public ErrorText As String = ""
        Sub New()
        End Sub

        ''' <summary>
        ''' Joins messages with "; ", with no separator before the first one. For example,
        ''' AddError("a") and then AddError("b") leaves "a; b". An empty message on an empty
        ''' ErrorText leaves it empty, but on a non-empty one it still appends the separator.
        ''' </summary>
        Public Sub AddError(ByVal message As String)
            If ErrorText <> "" Then
                ErrorText += "; "
            End If
            ErrorText += message
        End Sub
    End Class

    ''' <summary>
    ''' Runs the dictionary step, then parsing, then the target-specific action. Each one is skipped
    ''' once ReturnCode is non-zero. The result object is shared, so the caller sees the codes and
    ''' messages added at every stage. efinetExchangeEnabled hands back the flag that the script
    ''' set.
    ''' </summary>
    Public Sub RunScript(ByVal ownerForm As System.Windows.Forms.Form,
                                  ByVal scriptFile As String,
                                  ByVal dictionaryFile As String,
                                  ByRef efinetExchangeEnabled As Boolean,
                                  ByRef result As OperationResult)

        ' Filled by ApplyXmlDictionary only when the dictionary has a [VAR_IPADDR] row; otherwise
        ' it stays empty and no reconnection happens below.
        Dim logicalunitname As String = ""
        ApplyXmlDictionary(scriptFile, dictionaryFile, logicalunitname, result)

        If result.ReturnCode = 0 Then

            ' LoadAssignments sets this to True when the script turns the efinet exchange flag
            ' off; it is then handed to CreateCalibrationBinary.
            Dim changeProgrammerClosurePolicy As Boolean = False
            Dim clsCommand As New ScriptParameters
            Dim clsCommandSub As TalvaLor.Programming.Instruction() = {}

            ' Starts as True, so a script with no setEfinetExchangeFilesFlag row reports the
            ' exchange as enabled.
            clsCommand.EfinetExchangeEnabled = True

            Dim functionType As ScriptTarget = Nothing
            LoadAssignments(scriptFile, clsCommand, clsCommandSub, changeProgrammerClosurePolicy, functionType, result)

            ' Copied back before ReturnCode is checked, so the caller receives whatever flag value
            ' parsing reached even when a later validation failed.
            efinetExchangeEnabled = clsCommand.EfinetExchangeEnabled

            If result.ReturnCode = 0 Then

                ' Reconnects only when the dictionary supplied an address that differs from the
                ' current server address. Communication is disabled before it is enabled again
                ' with the new address.
                If logicalunitname <> "" _
                    AndAlso logicalunitname <> ClientHelpers.ServerAddress Then
                    ClientHelpers.DisableCommunication()
                    ClientHelpers.EnableCommunication(logicalunitname, True)
                End If

                ' Besides error messages, ErrorText also receives the source path and then the
                ' calibration path here, even when ReturnCode stays 0.
                If clsCommand.SourceFilePath <> "" Then
                    result.AddError(clsCommand.SourceFilePath)
                End If

                If clsCommand.CalibrationFilePath <> "" Then
                    result.AddError(clsCommand.CalibrationFilePath)
                End If

                ' Holds the calibration binary built by CreateCalibrationBinary; it stays Nothing
                ' when no binary is built and is disposed once the chosen path has finished.
                Dim HDBbyte As GallaNor.HybridData = Nothing

                If clsCommand.CalibrationFilePath.Trim <> "" Then
                    Dim isBinaryCalibration As Boolean = False
                    ' The path is upper-cased first, so "cal.s19" gives ".S19". Such a file is
                    ' treated as binary, and an unset category 0 is promoted to 1, while a
                    ' category from setCalibrationType (1 to 4) is kept.
                    Select Case Path.GetExtension(clsCommand.CalibrationFilePath.ToUpper)
                        Case ".BIN"
                            isBinaryCalibration = True
                        Case ".S19", ".S28", ".S37"
                            isBinaryCalibration = True
                            If clsCommand.CalibrationCategory = CType(0, SoftwareCategory) Then
                                clsCommand.CalibrationCategory = CType(1, SoftwareCategory)
                            End If
                        ' Any other extension is judged against the target device's macro data.
                        ' The extension is passed in its original case with the leading dot,
                        ' together with the flag and the category.
                        Case Else
                            Dim loadowner As New DataSet

                            Dim RecipeSet As Boolean = False
                            Dim AssignmentSet As Boolean = False
                            Dim SearchSet As Boolean = False
                            If DeviceSetupModule.DevicesXml.MyRead_GENERAL_MACRO(DeviceSetupModule.RemoteDevice, 1, DeviceSetupModule.AlterDevice, loadowner, clsCommand.TargetDeviceName, RecipeSet, AssignmentSet, SearchSet) = True Then
                                DeviceGridSelection.CheckCalibrationExtension(IO.Path.GetExtension(clsCommand.CalibrationFilePath), loadowner, isBinaryCalibration, clsCommand.CalibrationCategory)
                                loadowner.Dispose()
                            End If
                    End Select

                    ' The binary is built only for the trasMap target. If building fails, the run
                    ' stops at once with 10018 and none of the later branches runs.
                    If isBinaryCalibration AndAlso functionType = ScriptTarget.trasMap Then
                        Dim binaryCreated As Boolean = False
                        CreateCalibrationBinary(clsCommand, changeProgrammerClosurePolicy, HDBbyte, binaryCreated)
                        If Not binaryCreated Then
                            result.ReturnCode = 10018
                            Exit Sub
                        End If
                    End If
                Else
                    If HDBbyte Is Nothing = False Then
                        HDBbyte.Dispose()
                        HDBbyte = Nothing
                    End If
                End If

                ' Buffer handed to the save calls below; whatever it holds afterwards is written
                ' to OutputFileName.
                Dim DecryptedCsvBytes() As Byte = {}

                ' A trasMap script that names an output file exports to that file instead of
                ' programming the device. If the device macro data cannot be read, nothing is
                ' exported and ReturnCode stays 0.
                If (clsCommand.OutputFileName <> "") And (functionType = ScriptTarget.trasMap) Then

                    Dim recipeFromXml As New DataSet

                    Dim RecipeSet1 As Boolean = False
                    Dim AssignmentSet1 As Boolean = False
                    Dim SearchSet1 As Boolean = False
                    If DeviceSetupModule.DevicesXml.MyRead_GENERAL_MACRO(DeviceSetupModule.RemoteDevice, 1, DeviceSetupModule.AlterDevice, recipeFromXml, clsCommand.TargetDeviceName, RecipeSet1, AssignmentSet1, SearchSet1) = True Then

                        Dim ProtocolSpecificDevicename1 As String = ""
                        Dim propertiesFlag As Boolean
                        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.ServerNodes(0).ECTCommObj, DeviceHelpers.ErrorMessages, False, propertiesFlag, False, False, recipeFromXml, AssignmentSet1, clsCommand.TargetDeviceName, ProtocolSpecificDevicename1)

                        ' With a calibration binary the map is saved; without one, the firmware
                        ' from SourceFilePath is saved instead.
                        If HDBbyte Is Nothing = False Then

                            Dim EncryptedCSVList1 As New List(Of String)
                            Dim exportFlag As Boolean

                            ' The save call's return value replaces ReturnCode, and the file-write
                            ' handling below adjusts it further.
                            result.ReturnCode = DeviceHelpers.ProgrammingContext.Gestione_frmTrasTable_SAVE_MAP_NK(My.Forms.frmMDI, 0, recipeFromXml, AssignmentSet1, clsCommand.TargetDeviceName, HDBbyte, clsCommand.CalibrationCategory, clsCommand.CalibrationIndex, DecryptedCsvBytes, clsCommand.OutputFileName, exportFlag, EncryptedCSVList1, DeviceSetupModule.CrpOutputEnabled, True)
                            Try
                                File.WriteAllBytes(clsCommand.OutputFileName, DecryptedCsvBytes)
                                ' The remap from 10300 to 10019 happens only if the bytes were
                                ' written. A write exception skips it, adds the error and turns a
                                ' save result of 0 into 10300.
                                If result.ReturnCode = 10300 Then
                                    result.ReturnCode = 10019
                                End If
                            Catch ex As Exception
                                result.AddError(ex.Message)
                                If result.ReturnCode = 0 Then
                                    result.ReturnCode = 10300
                                End If
                            End Try
                        Else
                            Dim EncryptedCSVList1 As New List(Of String)
                            Dim exportFlag As Boolean

                            ' The HybridData over the source file is disposed as soon as the
                            ' firmware save returns, before the bytes are written to disk.
                            Using HDBbyte1 As New GallaNor.HybridData(clsCommand.SourceFilePath)

                                result.ReturnCode = DeviceHelpers.ProgrammingContext.Gestione_frmTrasTable_SAVE_FIRMWARE_NK(My.Forms.frmMDI, 0, recipeFromXml, AssignmentSet1, clsCommand.TargetDeviceName, HDBbyte1, DeviceSetupModule.CrpOutputEnabled, DecryptedCsvBytes, clsCommand.OutputFileName, exportFlag, EncryptedCSVList1, True)

                            End Using

                            ' Same write handling as the map branch, except that 10300 is remapped
                            ' to 10020. For example, a save returning 10300 followed by a
                            ' successful write gives 10020, and a save returning 0 followed by a
                            ' failed write gives 10300 with the exception text in ErrorText.
                            Try
                                File.WriteAllBytes(clsCommand.OutputFileName, DecryptedCsvBytes)
                                If result.ReturnCode = 10300 Then
                                    result.ReturnCode = 10020
                                End If
                            Catch ex As Exception
                                result.AddError(ex.Message)
                                If result.ReturnCode = 0 Then
                                    result.ReturnCode = 10300
                                End If
                            End Try

                        End If

                        recipeFromXml.Dispose()
                    End If

                ElseIf clsCommand.OutputFileName = "" And (functionType = ScriptTarget.trasMap) Then

                    ' A trasMap script without an output file programs the device. The parsed
                    ' fields, the optional calibration binary, the filtered instructions and the
                    ' dictionary address are all passed on, and the call's return value becomes
                    ' ReturnCode.
                    result.ReturnCode = DeviceGridSelection.RunOmniProgram(ownerForm,
                               True,
                               clsCommand.SourceFilePath,
                               clsCommand.LogicalUnit,
                               clsCommand.FileFlags,
                               clsCommand.Partition,
                               clsCommand.ByteIndex,
                               HDBbyte,
                               clsCommand.CalibrationFilePath,
                               clsCommand.CalibrationCategory,
                               clsCommand.CalibrationIndex,
                               clsCommand.TargetDeviceName,
                               clsCommand.AuxiliaryDeviceName,
                               clsCommandSub,
                               clsCommand.EnvironmentVariables,
                               clsCommand.ProgrammerId,
                               logicalunitname,
                               clsCommand.TargetDeviceSerial,
                               False,
                               False)

                ElseIf functionType = ScriptTarget.changeProg Then

                    ' changeProg path: it looks up the calibration descriptors that the source
                    ' device offers and, if the requested one is among them, starts the transfer.
                    ' This page value is passed both to the descriptor lookup and to the transfer.
                    Dim extensionWhichIsSendDirectlyWithoutModification As String = AppUtilities.ConvertMenuNameToPage("receivemainmapmenu")

                    Dim deviceid As String = clsCommand.SourceDeviceName

                    ' The device index is resolved from SourceDeviceName, the only device name a
                    ' changeProg script may set.
                    Dim deviceIndex As Integer = DeviceSetupModule.DevicesXml.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(deviceid)

                    Dim localcalibrationdescriptor As String = ""

                    Dim recipeFromXml1 As New DataSet

                    Dim RecipeSet1x As Boolean = False
                    Dim AssignmentSet1x As Boolean = False
                    Dim SearchSet1x As Boolean = False
                    If DeviceSetupModule.DevicesXml.MyRead_GENERAL_MACRO(DeviceSetupModule.RemoteDevice, 1, DeviceSetupModule.AlterDevice, recipeFromXml1, deviceid, RecipeSet1x, AssignmentSet1x, SearchSet1x) = True Then

                        Dim listofdesc As New List(Of String)
                        Dim descriptorIndex As Integer = 0

                        ' The calibration file's extension is passed without its dot, so "cal.abc"
                        ' gives "abc". The list that comes back holds the descriptors to compare
                        ' against.
                        CalibrationTransferModule.FillCalibrationIds(extensionWhichIsSendDirectlyWithoutModification, recipeFromXml1, clsCommand.CalibrationCategory, IO.Path.GetExtension(clsCommand.CalibrationFilePath).Trim(New Char() {"."c}), listofdesc, descriptorIndex)

                        ' The first exact, case-sensitive match with the script's descriptor wins,
                        ' and later entries are not examined.
                        For r As Integer = 0 To listofdesc.Count - 1

                            If listofdesc.Item(r) = clsCommand.CalibrationDescriptor Then

                                localcalibrationdescriptor = listofdesc.Item(r)
                                Exit For

                            End If

                        Next r

                    End If
                    recipeFromXml1.Dispose()

                    ' 10412 covers both a descriptor that is not in the list and a macro read that
                    ' failed, because the descriptor then stays empty.
                    If localcalibrationdescriptor = "" Then

                        result.ReturnCode = 10412

                    Else
                        ' LoadAssignments stored the index 0-based, so adding 1 restores the
                        ' script's 1-based value. For example, a script value of 3 is stored as 2
                        ' and passed here as 3. The calibration file's directory and extension
                        ' tell the transfer where and in what format to work.
                        result.ReturnCode = CalibrationTransferModule.DownloadCalibration(extensionWhichIsSendDirectlyWithoutModification, False, deviceIndex, clsCommand.CalibrationCategory, clsCommand.CalibrationIndex + 1, clsCommand.CalibrationDescriptor, localcalibrationdescriptor, deviceid, Nothing, Path.GetDirectoryName(clsCommand.CalibrationFilePath), Path.GetExtension(clsCommand.CalibrationFilePath))
                    End If

                End If

                ' Releases the calibration binary after the export, programming or transfer path
                ' has run.
                If HDBbyte Is Nothing = False Then
                    HDBbyte.Dispose()
                    HDBbyte = Nothing
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the calibration binary that RunScript later saves or programs. It reads the target
    ''' device's macro data and its protocol-specific name, loads the calibration file's bytes, and
    ''' lets a TalvaLor.Calibration object produce binaryData. If the macro read fails, succeeded
    ''' keeps the value the caller passed in, which RunScript sets to False.
    ''' </summary>
    Private Sub CreateCalibrationBinary(ByVal commandParameters As ScriptParameters,
                            ByVal changeProgrammerClosurePolicy As Boolean,
                            ByRef binaryData As GallaNor.HybridData,
                            ByRef succeeded As Boolean)

        Dim recipeLocalcalibrationsource As New DataSet

        Dim RecipeSet3 As Boolean = False
        Dim AssignmentSet3 As Boolean = False
        Dim SearchSet3 As Boolean = False
        If DeviceSetupModule.DevicesXml.MyRead_GENERAL_MACRO(DeviceSetupModule.RemoteDevice, 1, DeviceSetupModule.AlterDevice, recipeLocalcalibrationsource, commandParameters.TargetDeviceName, RecipeSet3, AssignmentSet3, SearchSet3) Then

            Dim ProtocolSpecificDevicename2 As String = ""
            Dim propertiesFlag As Boolean
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.ServerNodes(0).ECTCommObj, DeviceHelpers.ErrorMessages, False, propertiesFlag, False, False, recipeLocalcalibrationsource, AssignmentSet3, commandParameters.TargetDeviceName, ProtocolSpecificDevicename2)
            ' The requested category is set through the object initializer, before any other
            ' member of the Calibration object is used.
            With New TalvaLor.Calibration(DeviceSetupModule.DefaultLanguage,
                                                        DeviceSetupModule.ServerNodes(0).ECTCommObj,
                                                        DeviceSetupModule.IsExpertMode,
                                                        DeviceSetupModule.DevicesXml,
                                                        DeviceSetupModule.RemoteDevice,
                                                        DeviceSetupModule.Remotable32Agent,
                                                        DeviceSetupModule.AlterDevice,
                                                        DeviceHelpers.ErrorMessages) With {.Requested_Calibration_Category_assignment = commandParameters.CalibrationCategory}

                ' The calibration is labelled with the protocol-specific name from the properties
                ' lookup, not with TargetDeviceName.
                .BasicCalibrationInfo.Devicename = ProtocolSpecificDevicename2
                .BasicCalibrationInfo.TabelType = 0
                .BasicCalibrationInfo.CurrentDatabaseIsEncrypted = DeviceGridSelection.IsLoadedDeviceEncrypted

                Dim calibrationfileextension As String = ""
                ' The default extension comes from the descriptor name and is passed next to the
                ' calibration file's actual extension.
                ZenbeDor.GetDefaultCalibrationExtensionBasedOnDescriptorName(recipeLocalcalibrationsource, commandParameters.CalibrationCategory, commandParameters.CalibrationDescriptor, calibrationfileextension)

                Dim HDBbyte As Byte() = Nothing

                ' The calibration file is opened as HybridData here only to take its Buffer for
                ' the call below.
                Using HDBbyte1 As New GallaNor.HybridData(commandParameters.CalibrationFilePath)
                    HDBbyte = HDBbyte1.Buffer
                End Using

                succeeded = .CreaFileBinarioCheContieneIDatiDellaCalibrazione(changeProgrammerClosurePolicy, Nothing, MainFormHelper.IsOnlineMode, commandParameters.TargetDeviceName, recipeLocalcalibrationsource, AssignmentSet3, commandParameters.CalibrationIndex, HDBbyte, calibrationfileextension, Path.GetExtension(commandParameters.CalibrationFilePath), commandParameters.CalibrationDescriptor, binaryData, DeviceSetupModule.KeyFieldMode, 0)

                ' The Calibration object is closed before the With block ends, because the object
                ' is not kept anywhere else.
                .Close()

            End With

            recipeLocalcalibrationsource.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Replaces each dictionary Name with its XML-escaped Value throughout the target file and
    ''' writes the file back in place. A missing dictionary file is not an error, and nothing
    ''' changes. If the Dictionary table or its Name or Value column is missing, the file is not
    ''' rewritten and no error is raised. Any exception, including a missing target file or
    ''' unreadable dictionary XML, sets 10100 and adds the dictionary path to ErrorText.
    ''' </summary>
    Public Sub ApplyXmlDictionary(ByVal targetFile As String,
                                  ByVal dictionaryFile As String,
                                  ByRef ipAddress As String,
                                  ByRef result As OperationResult)

        Dim filecontent As String
        Dim filetopreprocess As DataSet
        If File.Exists(dictionaryFile) = True Then
            Try
                ' The target text is read before the dictionary is parsed, so a missing target
                ' file also ends in 10100.
                filecontent = File.ReadAllText(targetFile)
                filetopreprocess = New DataSet
                filetopreprocess.ReadXml(dictionaryFile, XmlReadMode.ReadSchema)
                If filetopreprocess.Tables.Contains("Dictionary") _
                AndAlso (filetopreprocess.Tables("Dictionary").Columns.Contains("Name") And filetopreprocess.Tables("Dictionary").Columns.Contains("Value")) Then
                    For Each row As DataRow In filetopreprocess.Tables("Dictionary").Rows
                        Dim varname As String = CStr(row("Name"))
                        ' Values are escaped so that characters such as "&" or "<" keep the
                        ' substituted script well-formed XML. For example, "a&b" becomes
                        ' "a&amp;b", and the ipAddress output receives the escaped form.
                        Dim varvalue As String = System.Security.SecurityElement.Escape(CStr(row("Value")))
                        ' Plain, case-sensitive replacement applied in row order, so a value that
                        ' contains a later row's name is replaced again. For example, "[A]" to
                        ' "[B]" followed by "[B]" to "x" leaves "x" wherever "[A]" was.
                        filecontent = filecontent.Replace(varname, varvalue)
                        ' If several [VAR_IPADDR] rows exist, the last one processed sets the
                        ' address.
                        If varname = "[VAR_IPADDR]" Then
                            ipAddress = varvalue
                        End If
                    Next
                    File.WriteAllText(targetFile, filecontent)
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                result.AddError(dictionaryFile)
                result.ReturnCode = 10100
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Parses the script into command fields and instructions, then decides and validates the
    ''' target. Failures exit at once with a code: 10001 for unreadable XML, 10002 for no
    ''' Assignments table, 10011 to 10017 for bad assignment rows, 10003, 10009, 10400 and 10012 for
    ''' a conflicting target, and 10004 and 10010 for trasMap preconditions. setEnvironmentVariables
    ''' is the only check that sets its code, 10021, without exiting.
    ''' </summary>
    Public Sub LoadAssignments(ByVal scriptFile As String,
                               ByRef command As ScriptParameters,
                               ByRef instructions As TalvaLor.Programming.Instruction(),
                               ByRef changeProgrammerClosurePolicy As Boolean,
                               ByRef target As ScriptTarget,
                               ByRef result As OperationResult)

        Dim ds As New DataSet()

        ' Try to parse the XML file
        Try
            ' ReadXml infers the tables from the element names, so the Assignments and
            ' Instructions tables exist only if the script contains those elements.
            ds.ReadXml(scriptFile)
            ' Check if Assignments table exists
            If Not ds.Tables.Contains("Assignments") Then
                result.AddError("The 'Assignments' table is missing in the XML file")
                result.ReturnCode = 10002
                Exit Sub
            End If
        Catch ex As Exception
            result.AddError("XML parsing error: " & ex.Message)
            result.ReturnCode = 10001
            Exit Sub
        End Try


        If ds.Tables.Contains("Instructions") AndAlso ds.Tables("Instructions").Rows.Count > 0 Then
            ' Only write, pause and readInLoop rows are kept, sorted by their Index column, so the
            ' order in the file does not matter.
            Dim filteredRows() As DataRow = ds.Tables("Instructions").Select("Name = 'write' or Name = 'pause' or Name = 'readInLoop'", "Index")
            ' With no matching rows, the upper bound is -1 and the array ends up empty.
            ReDim instructions(filteredRows.Length - 1)
            For i As Integer = 0 To filteredRows.Length - 1
                Dim commandname As String = filteredRows(i).Item("Name")
                If commandname = "write" OrElse commandname = "pause" OrElse commandname = "readInLoop" Then
                    instructions(i).CommandID = filteredRows(i).Item("Name")
                    ' Parameters are split on commas without trimming, so "1, 2" gives "1" and "
                    ' 2".
                    Dim cmdparameters() As String = Split(CStr(filteredRows(i).Item("Parameters")), ",")
                    ReDim instructions(i).Parameters(cmdparameters.Length - 1)
                    instructions(i).Parameters = cmdparameters
                    instructions(i).Stage = filteredRows(i).Item("Stage")
                End If
            Next
        End If

        ' First pass over the assignments, which handles only setEfinetExchangeFilesFlag; the main
        ' pass below ignores that type. Only 0 or 1 is accepted, and the last such row sets the
        ' flag. A 0 also sets changeProgrammerClosurePolicy, which stays True even if a later row
        ' sets 1.
        For i As Integer = 0 To ds.Tables("Assignments").Rows.Count - 1
            Dim row As DataRow = ds.Tables("Assignments").Rows(i)
            Dim parameters() As String = Split(StringModule.StringaNonNull(row, "Parameters"), ",")
            Dim type As String = CStr(row("Type"))
            If type = "setEfinetExchangeFilesFlag" Then
                Dim parameters0 As String = StringModule.StringaNonNull(row, "Parameters").Trim
                Dim flag As Integer = 1
                ' Text that does not parse as a number, including an empty value, fails with
                ' 10017, as does any number other than 0 or 1, such as 2.
                If Int32.TryParse(parameters0, flag) = False Then
                    result.ReturnCode = 10017
                    Exit Sub
                Else
                    If (flag <> 0) And (flag <> 1) Then
                        result.ReturnCode = 10017
                        Exit Sub
                    End If
                End If
                command.EfinetExchangeEnabled = (flag = 1)
                If command.EfinetExchangeEnabled = False Then
                    changeProgrammerClosurePolicy = True
                End If
            End If
        Next

        ' Main pass: each assignment type fills its own fields, and a later row of the same type
        ' overwrites an earlier one.
        For i As Integer = 0 To ds.Tables("Assignments").Rows.Count - 1

            Dim row As DataRow = ds.Tables("Assignments").Rows(i)
            Dim parameters() As String = Split(StringModule.StringaNonNull(row, "Parameters"), ",")
            Dim type As String = CStr(row("Type"))

            Select Case type

                Case "setFile"

                    ' setFile takes up to five comma-separated fields: source path, logical unit,
                    ' flags, partition and byte index. A sixth field fails with 10014.
                    Dim content As String = StringModule.StringaNonNull(row, "Parameters").Trim
                    If content = "" Then
                        'Parameter missing
                        Continue For
                    Else
                        Dim parameters0() As String = Split(content, ",")
                        If parameters0.Length > 0 Then
                            Dim parametervalue(-1) As CommonModuleAC.KeyValue
                            ReDim parametervalue(UBound(parameters0))

                            ' The fields are reset first, so a field omitted from this row does
                            ' not keep a value from an earlier setFile row.
                            command.SourceFilePath = ""
                            command.LogicalUnit = ""
                            command.FileFlags = 0US
                            command.Partition = ""
                            command.ByteIndex = 0
                            Try
                                For k As Integer = 0 To UBound(parameters0)
                                    Select Case k
                                        Case 0 : command.SourceFilePath = Trim(parameters0(0))
                                        Case 1 : command.LogicalUnit = Trim(parameters0(1))
                                        ' A non-numeric value or one out of range throws and gives
                                        ' 10014. The same holds for the byte index, where "256"
                                        ' fails because CByte accepts only 0 to 255.
                                        Case 2 : command.FileFlags = CUInt(parameters0(2))
                                        Case 3 : command.Partition = Trim(parameters0(3))
                                        Case 4 : command.ByteIndex = CByte(parameters0(4))
                                        Case Else
                                            result.AddError("Unexpected parameter in 'setFile' content")
                                            result.ReturnCode = 10014
                                            Exit Sub
                                    End Select
                                Next

                            Catch ex As Exception
                                result.AddError("XML parsing error: " & ex.Message)
                                result.ReturnCode = 10014
                                Exit Sub
                            End Try
                            ' If no partition is given, a logical unit is rejected with 10014, and
                            ' a source path, if given, must exist or the result is 10011. If a
                            ' partition is given, no source path is allowed. For example,
                            ' "app.hdr,,0,P1" fails with 10011.
                            If command.Partition = "" Then
                                If command.LogicalUnit <> "" Then
                                    result.AddError("Logical unit not specified")
                                    result.ReturnCode = 10014
                                    Exit Sub

                                Else
                                    If (command.SourceFilePath <> "") And (File.Exists(command.SourceFilePath) = False) Then
                                        result.ReturnCode = 10011
                                        Exit Sub
                                    End If
                                End If
                            Else
                                If command.SourceFilePath <> "" Then
                                    result.ReturnCode = 10011
                                    Exit Sub
                                End If
                            End If
                        Else
                            'Parameter missing
                            Continue For
                        End If
                    End If

                Case "setCalibrationFile"

                    ' Reset for each setCalibrationFile row, so a row that gives only a path uses
                    ' the first calibration.
                    command.CalibrationIndex = 0

                    Dim content As String = StringModule.StringaNonNull(row, "Parameters").Trim
                    If content = "" Then
                        'Parameter missing
                        Continue For
                    Else
                        Dim parameters0() As String = Split(content, ",")
                        If parameters0.Length > 0 Then
                            Dim parametervalue(-1) As CommonModuleAC.KeyValue
                            ReDim parametervalue(UBound(parameters0))

                            Try
                                For k As Integer = 0 To UBound(parameters0)
                                    Select Case k
                                        Case 0 : command.CalibrationFilePath = Trim(parameters0(0))
                                        Case 1
                                            ' The script gives a 1-based index that is stored
                                            ' 0-based, so "2" is stored as 1. "0" becomes -1 and
                                            ' is rejected with 10013 by the check in the same
                                            ' iteration.
                                            command.CalibrationIndex = CInt(parameters0(1)) - 1
                                        Case Else
                                            result.AddError("Unexpected parameter in 'setCalibrationFile' content")
                                            result.ReturnCode = 10015
                                            Exit Sub
                                    End Select
                                    If command.CalibrationIndex < 0 Then
                                        result.AddError("The 0-based index of the calibration does not have a valid value")
                                        result.ReturnCode = 10013
                                        Exit Sub
                                    End If
                                Next

                            Catch ex As Exception
                                result.AddError("XML parsing error: " & ex.Message)
                                result.ReturnCode = 10015
                                Exit Sub
                            End Try
                        Else
                            'Parameter missing
                            Continue For
                        End If
                    End If

                ' Only categories 1 to 4 are accepted. A non-numeric value or any other number
                ' fails with 10016.
                Case "setCalibrationType"

                    Dim valIn As Integer
                    If Int32.TryParse(StringModule.StringaNonNull(row, "Parameters").Trim, valIn) = False Then
                        command.CalibrationCategory = valIn
                        result.ReturnCode = 10016
                        Exit Sub
                    Else
                        Select Case valIn
                            Case 1, 2, 3, 4
                                command.CalibrationCategory = valIn
                                Continue For
                            Case Else
                                result.ReturnCode = 10016
                                Exit Sub
                        End Select
                    End If


                Case "setCalibrationDescriptor"

                    Dim valIn As String = StringModule.StringaNonNull(row, "Parameters").Trim

                    command.CalibrationDescriptor = valIn

                Case "setSourceDeviceName"

                    command.SourceDeviceName = Trim(parameters(0))

                Case "setTargetDeviceName"

                    command.TargetDeviceName = Trim(parameters(0))

                Case "setAuxiliaryDeviceName"

                    command.AuxiliaryDeviceName = Trim(parameters(0))

                Case "setMasterID"

                    ' Only "efinet", in any letter case, changes ProgrammerId; any other value
                    ' leaves the default from ScriptParameters.
                    Select Case LCase(parameters(0))
                        Case "efinet"
                            command.ProgrammerId = CType(20, VallaLin.SyneBex.PROGRAMMER_ID)
                    End Select

                Case "setTargetDeviceSN"

                    command.TargetDeviceSerial = Trim(parameters(0))

                ' "A=1,B=2" gives the pairs A=1 and B=2, with spaces around keys and values
                ' trimmed. An item without exactly one "=", such as "A=1=2", sets 10021 but
                ' parsing goes on, and that slot keeps an empty key and value.
                Case "setEnvironmentVariables"

                    Dim content As String = StringModule.StringaNonNull(row, "Parameters").Trim
                    If content = "" Then
                        'Parameter missing
                        Continue For
                    Else
                        Dim parameters0() As String = Split(content, ",")
                        If parameters0.Length > 0 Then
                            command.EnvironmentVariables = New CommonModuleAC.KeyValue(UBound(parameters0)) {}
                            For ii As Integer = 0 To UBound(parameters0)
                                Dim kv() As String = Split(parameters0(ii), "=")
                                If kv.Length = 2 Then
                                    command.EnvironmentVariables(ii).Key = kv(0).Trim
                                    command.EnvironmentVariables(ii).Value = kv(1).Trim
                                Else
                                    result.ReturnCode = 10021
                                End If
                            Next
                        Else
                            'Parameter missing
                            Continue For
                        End If
                    End If

                ' The output extension also switches the module-wide
                ' DeviceSetupModule.CrpOutputEnabled: 1 for .HDR and 0 for .CPT. Any other
                ' extension leaves it as it was. RunScript passes it to the save calls.
                Case "setOutputFileName"

                    Dim content As String = StringModule.StringaNonNull(row, "Parameters").Trim
                    command.OutputFileName = content

                    Select Case Path.GetExtension(command.OutputFileName).ToUpper
                        Case ".HDR"
                            DeviceSetupModule.CrpOutputEnabled = 1
                        Case ".CPT"
                            DeviceSetupModule.CrpOutputEnabled = 0
                        Case Else

                    End Select

            End Select

        Next

        ' The default target is trasMap. A source device name and a target device name together
        ' fail with 10003. A source name alone selects changeProg, which needs a calibration file
        ' (10009) and forbids an output file (10400). A target name alone keeps trasMap and
        ' requires an existing calibration file if one is named (10012).
        target = ScriptTarget.trasMap

        If command.SourceDeviceName <> "" And command.TargetDeviceName <> "" Then
            result.ReturnCode = 10003
            Exit Sub
        Else
            If command.SourceDeviceName <> "" Then

                target = ScriptTarget.changeProg

                If command.CalibrationFilePath = "" Then
                    result.ReturnCode = 10009
                    Exit Sub

                Else

                    If command.OutputFileName <> "" Then
                        result.ReturnCode = 10400
                        Exit Sub
                    End If

                End If

            Else

                If command.TargetDeviceName <> "" Then
                    target = ScriptTarget.trasMap

                    If (command.CalibrationFilePath <> "") And (File.Exists(command.CalibrationFilePath) = False) Then
                        result.AddError(command.CalibrationFilePath)
                        result.ReturnCode = 10012
                        Exit Sub
                    End If

                End If

            End If

        End If

        ' Extra checks for trasMap. Source and calibration files with the HDR, CPT, HDP or CRP
        ' extension are tested for well-formedness by ProgrammingContext.
        If target = ScriptTarget.trasMap Then

            Dim isemptySourceFile, isemptyCalibrationFile As Boolean

            If (command.SourceFilePath <> "") Then
                Dim etbin0 As String = Path.GetExtension(command.SourceFilePath).ToUpper.TrimStart(New Char() {"."c})
                isemptySourceFile = True
                Select Case UCase(etbin0)
                    Case "HDR", "CPT"

                        isemptySourceFile = DeviceHelpers.ProgrammingContext.HDR_Or_CPT_IsWellFormed(command.SourceFilePath) = False

                    Case "HDP", "CRP"

                        isemptySourceFile = DeviceHelpers.ProgrammingContext.HDP_Or_CRP_IsWellFormed(command.SourceFilePath) = False

                    Case Else

                End Select
            Else
                isemptySourceFile = False
            End If

            If (command.CalibrationFilePath <> "") Then
                Dim etbin As String = Path.GetExtension(command.CalibrationFilePath).ToUpper.TrimStart(New Char() {"."c})
                isemptyCalibrationFile = False
                Select Case UCase(etbin)
                    Case "HDR", "CPT"

                        isemptyCalibrationFile = DeviceHelpers.ProgrammingContext.HDR_Or_CPT_IsWellFormed(command.CalibrationFilePath) = False

                    Case "HDP", "CRP"

                        isemptyCalibrationFile = DeviceHelpers.ProgrammingContext.HDP_Or_CRP_IsWellFormed(command.CalibrationFilePath) = False

                    Case Else

                End Select
            Else
                isemptyCalibrationFile = False
            End If

            ' An export, or a source or calibration file flagged by the checks above, requires
            ' TargetDeviceName to name an existing file, or the result is 10004.
            If command.OutputFileName <> "" _
                Or isemptySourceFile Or isemptyCalibrationFile Then
                If File.Exists(command.TargetDeviceName) = False Then
                    result.AddError(command.TargetDeviceName)
                    result.ReturnCode = 10004
                    Exit Sub
                End If
            End If

            ' A trasMap script with no source file, no calibration file and no partition has
            ' nothing to process and fails with 10010.
            If (command.SourceFilePath = "") And (command.CalibrationFilePath = "") And (command.Partition = "") Then
                result.AddError("")
                result.ReturnCode = 10010
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Fields that LoadAssignments fills from the script and that RunScript and
    ''' CreateCalibrationBinary read. An empty string means the value is not set. CalibrationIndex
    ''' is stored 0-based. A CalibrationCategory of 0 is the unset value that RunScript promotes for
    ''' S-record calibration files. EnvironmentVariables starts as an empty array, not Nothing.
    ''' </summary>
    Public Class ScriptParameters
        Public EfinetExchangeEnabled As Boolean = True
        Public SourceDeviceName As String = ""
        Public TargetDeviceName As String = ""
        Public AuxiliaryDeviceName As String = ""
        Public ProgrammerId As VallaLin.SyneBex.PROGRAMMER_ID = CType(1, VallaLin.SyneBex.PROGRAMMER_ID)
        Public TargetDeviceSerial As String = "0"
        Public SourceFilePath As String = ""
        Public LogicalUnit As String = ""
        Public FileFlags As UInteger = 0US
        Public Partition As String = ""
        Public ByteIndex As Byte = 0
        Public CalibrationFilePath As String = ""
        Public CalibrationIndex As Integer = 0
        Public EnvironmentVariables As CommonModuleAC.KeyValue() = New CommonModuleAC.KeyValue(-1) {}
        Public CalibrationCategory As LorneNex.SoftwareCategory = CType(0, LorneNex.SoftwareCategory)
        Public CalibrationDescriptor As String = ""
        Public OutputFileName As String = ""
    End Class

End Module
End Namespace
