' Supports a calibration import job. It can confirm and load the device's ELF for symbol
' validation, check factory names against that ELF, build a text log that is shown at the end, and
' refresh the device data and channel grid once rows have been inserted. The log writers all
' append to one StringBuilder that the caller passes from WriteImportStart through to WriteJobEnd,
' which displays it. ImportCounter carries the job's tallies into DisplayErrorsFromImportProcess.
' The other types hold the lists, cell ranges and column values the import passes around.
Imports System.Text
Imports ECTDbClassLibrary
Imports IxdeLio
Imports GallaNor.BriraLix
Imports LandaVik.StringModule
Imports DeviceContext
Imports ElfSymbolValidation
Imports DeviceEditorControlRegistry

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Returns False only when the user cancels the load prompt or answers No to the missing-ELF
    ''' prompt, so the caller can abort the import; every other path returns True. LoadElf ends True
    ''' only when the user chose Yes and LoadElfForValidation succeeded. Devices that are not ELF
    ''' oriented return True with LoadElf False and show no prompt.
    ''' </summary>
    Public Function ConfirmAndLoadElf(ByRef LoadElf As Boolean) As Boolean
        LoadElf = False
        Dim elfDate As DateTime
        Dim dateChanged As Boolean

        If ActiveDevice.CurrentDevice.ElfOriented Then
            Dim elfName As String = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(elfDate)
            Dim idStringSize As Integer
            Dim errorText As String = ""
            Dim errorAddress As Long = 0L

            If ELFExists(elfName, elfDate, dateChanged, Generico.SharedVars.extern_CheckELFDateEnable) Then
                Dim confirmArgs As String() = {""}
                ' Cancel aborts the whole operation with False; No carries on without loading the
                ' ELF.
                Select Case CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNoCancel, 57, confirmArgs)
                    Case MsgBoxResult.Cancel
                        Return False
                    Case MsgBoxResult.No
                        LoadElf = False
                    Case MsgBoxResult.Yes
                        LoadElf = True
                        ' Reads the ID string settings from the first ELFData row, so that table
                        ' must hold at least one row here; a null ELFIDStringSize is treated as 0.
                        Dim idStringName As String = StringaNonNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
                        If IsDBNull(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFIDStringSize")) Then
                            idStringSize = 0
                        Else
                            idStringSize = CInt(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0)("ELFIDStringSize"))
                        End If

                        Dim rangesFlag As Boolean = False
                        Dim loaded As Boolean
                        loaded = Generico.elfo.LoadElfForValidation(Generico.SharedVars.MyRemotable32AgentInterfaceObj, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag, elfName, ActiveDevice.CurrentDevice.GetExcludedPrefixesList(), ActiveDevice.CurrentDevice.GetUseIncludedAddressRangesList(), ActiveDevice.CurrentDevice.GetAddressRangesList(rangesFlag), ActiveDevice.CurrentDevice.Get_ArrayGroupingFlag(ActiveDevice.CurrentDevice.DeviceDataSet), idStringName, idStringSize, errorText, errorAddress)

                        ' These two calls run whether or not the load succeeded; a failed load
                        ' shows only in LoadElf being cleared afterwards.
                        ECTDeviceValidationModule.AssegnaVariabileInDtb(Generico.SharedVars.MyRemotable32AgentInterfaceObj, ActiveDevice.CurrentDevice, Generico.elfo, elfName, Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
                        UpdateChangeFlagAndRefresh()
                        If Not loaded Then
                            LoadElf = False
                        End If
                End Select
            Else
                Dim missingArgs As String() = {elfName}
                ' When the ELF is not found, Yes continues the import without it (LoadElf False)
                ' and No aborts by returning False.
                If CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 41, missingArgs) = MsgBoxResult.No Then Return False
                LoadElf = False
            End If
        Else
            LoadElf = False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Starts at True, so a name passes unless the device is ELF oriented and CheckInElf is set. In
    ''' that case it is False only when Naviga2 leaves foundIndex at -1, meaning FactoryName was not
    ''' located.
    ''' </summary>
    Public Function TryNavigateElf(ByVal FactoryName As String, ByVal CheckInElf As Boolean, ByVal NavigateOption As Boolean, ByVal NavigateLevel As Integer) As Boolean
        Dim found As Boolean = True

        If ActiveDevice.CurrentDevice.ElfOriented Then
            If CheckInElf Then
                Dim foundIndex As Integer = -1
                Dim foundPath As String = ""
                Dim childInfo As ElfClass.ELFChildType
                childInfo = Nothing
                childInfo.NewName = ""
                Generico.elfo.Naviga2(FactoryName, NavigateOption, NavigateLevel, foundIndex, foundPath, childInfo)
                If foundIndex = -1 Then found = False
            End If
        End If

        Return found
    End Function

    ''' <summary>
    ''' Opens the log with a timestamped header and a blank line; call it first, then the descriptor
    ''' and scope writers, and WriteJobEnd last.
    ''' </summary>
    Public Sub WriteImportStart(ByRef logstring As StringBuilder)

        logstring.AppendLine("Start of import job:        " & DateTime.Now.ToString)
        logstring.AppendLine("")

    End Sub

    ''' <summary>
    ''' Records the source name given by the caller and, as target, the active descriptor of the
    ''' current device; WriteTargetDescriptor writes only the target line.
    ''' </summary>
    Private Sub WriteSourceDescriptor(ByRef logstring As StringBuilder, ByVal SrcDescriptorName As String)

        logstring.AppendLine("Source descriptor name: " & SrcDescriptorName)

        logstring.AppendLine("Target descriptor name: " & ActiveDevice.CurrentDevice.NomeDesAttivo)

        logstring.AppendLine("")
    End Sub

    Public Sub WriteTargetDescriptor(ByRef logstring As StringBuilder)

        logstring.AppendLine("Target descriptor name: " & ActiveDevice.CurrentDevice.NomeDesAttivo)

        logstring.AppendLine("")
    End Sub

    ''' <summary>
    ''' ApplyFilters only chooses which of the two scope sentences goes into the log; no filtering
    ''' happens here.
    ''' </summary>
    Public Sub WriteImportScope(ByRef logstring As StringBuilder, ByVal ApplyFilters As Boolean)

        If ApplyFilters = True Then
            logstring.AppendLine("Items will be imported if their factory names can be found in the elf of current device")


        Else

            logstring.AppendLine("All items will be imported")
        End If

        logstring.AppendLine("")

    End Sub

    Private Sub WriteCalibrationScope(ByRef logstring As StringBuilder, ByVal ListName As String, ByVal OnlyCurrentList As Boolean)

        If OnlyCurrentList = True Then
            logstring.AppendLine("The import job involves only the current list: " & ListName)
        Else

            logstring.AppendLine("The import job involves all calibration lists")
        End If

        logstring.AppendLine(" ")

    End Sub

    ''' <summary>
    ''' Closes the log with a timestamp and hands the whole accumulated text to
    ''' ShowTextFileWithUiLocked.
    ''' </summary>
    Public Sub WriteJobEnd(ByVal logstring As StringBuilder)

        logstring.AppendLine("")
        logstring.AppendLine("End of import job: " & DateTime.Now.ToString)
        ShowTextFileWithUiLocked(logstring.ToString)


    End Sub

    Public Sub SelectAllChannels()

        RefillChannelsGrid(ControlRegistry.GetChannels().CHANNELS_ALL)
        ControlRegistry.GetChannels().RefreshChannelsScrollBarsAndGoToTheLastRowAterAddingOperation = True

    End Sub

    ''' <summary>
    ''' The rebuild, validation and rebinding steps run only when the import inserted at least one
    ''' row; UpdateChangeFlagAndRefresh runs in every case, including a job with no insertions.
    ''' </summary>
    Public Sub DisplayErrorsFromImportProcess(logger As ImportCounter)


        Dim ThisTable As String = "Channels"

        If logger.InsertedCount > 0 Then

            ' The address table and map are rebuilt first. ELF validation then runs on
            ' ELF-oriented devices, and scalings are rebound after that.
            ActiveDevice.CurrentDevice.RicreaTabAdrComeProgressivoSoloSeElfOriented()
            ActiveDevice.CurrentDevice.CreaMappaITS()

            Dim mystate2 As Boolean

            If ActiveDevice.CurrentDevice.ElfOriented Then
                Dim validationResult As Boolean = False
                ElfValidationWorkflow.ValidateActiveElf(False, "", validationResult)
            End If

            BindScalings()
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            ' Sets the filling flag around AcceptChanges and then restores the value
            ' ExchangeFillingControlsFlag returned, so a flag that was already True stays True.
            mystate2 = ExchangeFillingControlsFlag(True)
            ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
            ExchangeFillingControlsFlag(mystate2)

            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables(ThisTable).Rows.Count > 0 Then
                ' Moves the navigator to the last listed row, so with 10 rows the position becomes
                ' 9, and then loads that channel's details.
                ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count - 1
                LoadChannelDetails()
            End If

            RestoreSuperGridState(ControlRegistry.GetChannels().CHANNELS_ALL)
            RefreshChannelsGroups()

        End If

        UpdateChangeFlagAndRefresh()

    End Sub


    ''' <summary>
    ''' Returns true if the exit code reported by the called program is non conventional.
    ''' </summary>
    Public Function IsKnownMode(ByVal ExitCode As Integer) As Boolean

        ' Only exit codes 1 through 4 return True; 0, negative codes and codes of 5 or more return
        ' False.
        Select Case ExitCode

            Case 1 To 4

                Return True

        End Select

        Return False

    End Function

    Public Class CalibrationContext


        Public _lists As New ImportLists

        Public _names As New List(Of String)

        Public _indexes As New List(Of Integer)

    End Class

    ''' <summary>
    ''' Separate lists of indexes, addresses, names, offsets, rows and column-value groups; nothing
    ''' in the class keeps their lengths in step.
    ''' </summary>
    Public Class ImportLists

        Public Indexes As New List(Of Integer)

        Public Addresses As New List(Of Long)

        Public Names As New List(Of String)

        Public Offsets As New List(Of Integer)

        Public Rows As New List(Of DataRow)

        Public Groups As New List(Of List(Of ColumnValue))

    End Class

    Public Structure CellRange
        Public StartRow As Integer

        Public StartColumn As Integer

        Public EndRow As Integer

        Public EndColumn As Integer

        Public Status As Integer

        Public Label As String

        ''' <summary>
        ''' Sets -1 for each bound, an empty label and status 0, so a reset range can be told apart
        ''' from one that starts at row or column 0.
        ''' </summary>
        Public Sub Reset()

            StartRow = -1
            StartColumn = -1
            EndRow = -1
            EndColumn = -1
            Label = ""
            Status = 0

        End Sub

    End Structure

    ''' <summary>
    ''' Tallies for one import job. Every counter starts at zero, and the Set methods are
    ''' alternative setters for the same properties.
    ''' </summary>
    Public Class ImportCounter

        Public Property InsertedCount As Integer = 0

        Public Property UpdatedCount As Integer = 0

        Public Property DeletedCount As Integer = 0

        Public Property SkippedCount As Integer = 0

        Public Property ErrorCount As Integer = 0

        Public Property WarningCount As Integer = 0
        ''' <summary>
        ''' InsertedCount under the name the A2L import counts the channels and values it adds by.
        ''' </summary>
        Public Property ChannelCount As Integer
            Get
                Return InsertedCount
            End Get
            Set(value As Integer)
                InsertedCount = value
            End Set
        End Property

        Public Sub SetUpdatedCount(ByVal value As Integer)
            UpdatedCount = value
        End Sub
        Public Sub SetDeletedCount(ByVal value As Integer)
            DeletedCount = value
        End Sub
        Public Sub SetSkippedCount(ByVal value As Integer)
            SkippedCount = value
        End Sub
        Public Sub SetErrorCount(ByVal value As Integer)
            ErrorCount = value
        End Sub
        Public Sub SetWarningCount(ByVal value As Integer)
            WarningCount = value
        End Sub
        Public Function GetNumberOfErrorEvents() As Integer
            Return InsertedCount
        End Function
        Public Sub SetNumberOfErrorEvents(ByVal value As Integer)
            InsertedCount = value
        End Sub
        Public Function NewVariablesCount() As Integer
            Return InsertedCount
        End Function

        ''' <summary>
        ''' True when any counter is above zero, so a job with only one warning returns True, while
        ''' negative values count as not filled. Or does not short-circuit, so all six counters are
        ''' compared.
        ''' </summary>
        Public Function IsAnyPartialReportRowFilled() As Boolean
            Return InsertedCount > 0 Or
                UpdatedCount > 0 Or
                DeletedCount > 0 Or
                SkippedCount > 0 Or
                ErrorCount > 0 Or
                WarningCount > 0
        End Function


        ''' <summary>
        ''' Sum of all six counters; for example, 3 inserted, 1 updated and 2 skipped gives 6.
        ''' </summary>
        Friend Function TotalCount() As Integer


            Return InsertedCount + UpdatedCount + DeletedCount + SkippedCount + ErrorCount + WarningCount


        End Function


    End Class

    Public Structure DisplayMode
        Public Row As DataRow

        Public Flags As Byte

        Public IsSelected As Boolean

        ' The scaling dialog's state: the row it edits (Row, also the default scaling handed over), its mode
        ' (Flags), the decimals it starts from, and whether the user confirmed it.
        Public AttivaDecimaliScalatura As Integer
        Public Confirmed As Boolean
        Public extern_DialogIsActive As Boolean

    End Structure

    ''' <summary>
    ''' Pairs a column key with a value of any type; the inner lists of ImportLists.Groups are made
    ''' of these.
    ''' </summary>
    Public Structure ColumnValue
        Public Key As String

        Public Value As Object

    End Structure


End Module
End Namespace
