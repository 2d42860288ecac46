' Upgrades a database object in place to the latest schema revision for its file kind, which is
' kept in numbered flags on the object. InternalUpdateXdb reads the kind from flag 10 and the
' stored revision from flags 4, 5 and 6. It compares them with IsOlderVersion and, when the stored
' revision is older, runs a per-kind chain of steps that each advance the revision one level. Most
' steps make a table active and then add, remove or rename fields and records on it, so each
' helper depends on the table selected just before it. The Converti helpers fill new string fields
' from the values of existing source fields by fixed prefix rules, with one of them working on a
' DataTable instead; after the chain the flags take the target revision and the object is saved.
Option Explicit On
Imports LandaVik

''' <summary>
''' Holds no upgrade state beyond the disposal flag and one public integer, and the upgrade methods
''' act on the database object passed in, so one instance can upgrade several files in turn.
''' </summary>
Public Class ELVENODtbUpdater
    Implements IDisposable

#Region "Variables"
    ''' <summary>
    ''' Read and set only by Dispose(Boolean).
    ''' </summary>
    Protected disposed As Boolean = False
    Public extern_Upd_BitRate As Integer
#End Region

#Region "Sub and Functions"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Public entry point; it passes the same reference on, so the upgrade and the save act on the
    ''' caller's object.
    ''' </summary>
    Public Sub UpdateXdb(ByRef dtb As EFITBaseNET)
        InternalUpdateXdb(dtb)
    End Sub

    ''' <summary>
    ''' Three-byte revision compared field by field in IsOlderVersion; a default instance is 0.0.0.
    ''' </summary>
    Private Structure VersionInfo
        Public Major As Byte
        Public Minor As Byte
        Public Revision As Byte
    End Structure

    ''' <summary>
    ''' Lexicographic comparison: Major decides unless equal, then Minor, then Revision, and equal
    ''' versions give False. Example: 1.0.4 against 1.2.0 has equal majors and 0 &lt; 2, so True;
    ''' 1.5.0 against 1.4.9 gives False at the minor step. Because the fields are Byte, no value
    ''' compares as older than 0.0.0.
    ''' </summary>
    Private Function IsOlderVersion(ByRef current As VersionInfo, ByRef target As VersionInfo) As Boolean
        Dim result As Boolean = False
        If current.Major < target.Major Then
            result = True
        ElseIf current.Major = target.Major Then
            If current.Minor < target.Minor Then
                result = True
            ElseIf current.Minor = target.Minor Then
                If current.Revision < target.Revision Then
                    result = True
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds a VersionInfo from three bytes so each upgrade step can state its target inline.
    ''' </summary>
    Private Function MakeVersion(ByRef major As Byte, ByRef minor As Byte, ByRef revision As Byte) As VersionInfo
        Dim version As New VersionInfo() With {.Major = major, .Minor = minor, .Revision = revision}
        Return version
    End Function

    ''' <summary>
    ''' Single step for kind 3: below 1.0.0 the communication tables and Settings records are
    ''' removed. The revision is ByRef and is moved to the step's target, so a step added after it
    ''' would compare against the upgraded value.
    ''' </summary>
    Private Sub UpdateDbtRevision(ByRef dtb As EFITBaseNET, ByRef revision As VersionInfo)
        ' Update to 1.0.0 -> removes the old baud rate and port settings
        If IsOlderVersion(revision, MakeVersion(1, 0, 0)) = True Then
            RemoveOldCommSettings(dtb)
            revision = MakeVersion(1, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Chain for kind 2. Steps run in ascending order, and each one that runs sets revision to its
    ''' own target. A file stored at 1.2.0 therefore skips the first four steps and runs the 1.4.0,
    ''' 1.5.0 and 1.6.0 steps, while one at 0.9.0 runs all seven. A new step must go at the end with
    ''' a target above 1.6.0, and the kind 2 target in InternalUpdateXdb must be raised to match, or
    ''' the chain is never entered.
    ''' </summary>
    Private Sub UpdateDatRevision(ByRef dtb As EFITBaseNET, ByRef revision As VersionInfo)
        ' Update to 1.0.0 -> tables standardization
        If IsOlderVersion(revision, MakeVersion(1, 0, 0)) Then
            RemoveStackFields(dtb)
            revision = MakeVersion(1, 0, 0)
        End If

        'Update to 1.0.3
        If IsOlderVersion(revision, MakeVersion(1, 0, 3)) Then
            MoveBitRateToCanLineSettings(dtb)
            revision = MakeVersion(1, 0, 3)
        End If

        'Update to 1.0.4 -> rimuovo il record TabAdr = -1
        If IsOlderVersion(revision, MakeVersion(1, 0, 4)) Then
            RemoveTabAdrRecord(dtb)
            revision = MakeVersion(1, 0, 4)
        End If

        'Update to 1.2.0
        If IsOlderVersion(revision, MakeVersion(1, 2, 0)) Then
            ' Adds Address to Channels; the 1.5.0 step then trims Channels back to one Address
            ' field if more than one exists.
            AddAddressField(dtb)
            revision = MakeVersion(1, 2, 0)
        End If

        'Update to 1.4.0
        If IsOlderVersion(revision, MakeVersion(1, 4, 0)) Then
            ConvertAddressFields(dtb)
            revision = MakeVersion(1, 4, 0)
        End If

        'Update to 1.5.0
        If IsOlderVersion(revision, MakeVersion(1, 5, 0)) Then
            RemoveDuplicateAddressFields(dtb)
            revision = MakeVersion(1, 5, 0)
        End If

        ' Update to 1.6.0
        If IsOlderVersion(revision, MakeVersion(1, 6, 0)) Then
            RenameMapStartAddressField(dtb)
            revision = MakeVersion(1, 6, 0)
        End If
    End Sub

    ''' <summary>
    ''' Drops two tables and a set of Channels fields when present. Each lookup writes the current
    ''' position into index, and the removal uses it at once, so positions shifted by earlier
    ''' removals do not matter. Absent tables and fields are skipped, so the step also runs on files
    ''' that already lack some of them.
    ''' </summary>
    Private Sub RemoveStackFields(ByRef dtb As EFITBaseNET)
        Dim index As Integer

        If dtb.ELVENODtbTableExists("StackLevels", index) Then
            dtb.ELVENODtbRemoveTable(index)
        End If
        If dtb.ELVENODtbTableExists("StackUnits", index) Then
            dtb.ELVENODtbRemoveTable(index)
        End If

        ' Channels must be made active because the field calls that follow act on whichever table
        ' is active.
        If dtb.ELVENODtbTableExists("Channels", 0) Then
            dtb.ELVENODtbSetActiveTable("Channels", 0, False)
            If dtb.ELVENODtbTableFieldExists("StackName", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("StackChNumber", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("StackUnitsCode", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("StackUserLevel", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("StackG1", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("StackG2", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("StackO1", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("StackO2", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("VarNameL6", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("VarNameL7", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("VarNameL8", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("VarNameL9", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("VarNameL10", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("DescL6", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("DescL7", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("DescL8", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("DescL9", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
            If dtb.ELVENODtbTableFieldExists("DescL10", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the first Channels record whose TabAdr equals -1 is removed. The find leaves the match
    ''' position in the records pointer, which is read back for the removal, and NoMatch is checked
    ''' first so nothing is deleted when no record matches.
    ''' </summary>
    Private Sub RemoveTabAdrRecord(ByRef dtb As EFITBaseNET)
        Dim tableName As String = "Channels"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            dtb.ELVENODtbTableRecordsFindFirst("TabAdr", "-1", 0)

            If dtb.ELVENODtbTableRecordsNoMatch = False Then
                dtb.ELVENODtbTableRemoveRecord(dtb.ELVENODtbTableRecordsPointerOut, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds Address only when absent, so running the step again does not add a second one.
    ''' </summary>
    Private Sub AddAddressField(ByRef dtb As EFITBaseNET)
        Dim tableName As String = "Channels"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            If dtb.ELVENODtbTableFieldExists("Address", 0) = False Then
                dtb.ELVENODtbTableAddField("Address", 10, 50)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the first Address field of Channels and removes the rest; field positions are 1-based.
    ''' The removal loop walks from the last field down, so removing a field does not shift the
    ''' positions still to be visited. Example: Address at fields 2, 5 and 7 gives a count of 3;
    ''' field 7 is removed (count 2), then field 5 (count 1), and the loop exits, leaving field 2.
    ''' </summary>
    Private Sub RemoveDuplicateAddressFields(ByRef dtb As EFITBaseNET)
        Dim tableName As String = "Channels"
        Dim addressCount As ULong
        Dim fieldsCount As Integer


        If dtb.ELVENODtbTableExists(tableName, 0) Then

            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            addressCount = 0
            fieldsCount = dtb.ELVENODtbTableFieldsCount

            For I As Integer = 1 To fieldsCount
                If dtb.ELVENODtbTableFieldName(I) = "Address" Then
                    addressCount += 1
                End If
            Next

            If addressCount > 1 Then
                For I As Integer = dtb.ELVENODtbTableFieldsCount To 1 Step -1
                    If dtb.ELVENODtbTableFieldName(I) = "Address" Then
                        If addressCount > 1 Then
                            dtb.ELVENODtbTableRemoveField(I)
                            addressCount -= 1
                            If addressCount = 1 Then Exit For
                        End If
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' For each listed table that exists, makes it active and adds XA_ or XAV_ string fields built
    ''' from its source fields. The Converti helpers act on the active table, so each group must
    ''' follow its own SetActiveTable call. Source fields stay in place, apart from CanTabLen. A
    ''' helper whose target field already exists does nothing, so earlier results are not
    ''' overwritten.
    ''' </summary>
    Private Sub ConvertAddressFields(ByRef dtb As EFITBaseNET)
        Dim tableName As String = "TabCan"
        Dim index As Integer
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)

            ConvertiIndirizziCampo(dtb, "MapSwitch", "", "", "XA_MapSwitch")
            ConvertiIndirizziCampo(dtb, "MapDcp", "", "", "XA_MapDcp")
        End If

        tableName = "TabCanFW"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)

            ConvertiIndirizziCampo(dtb, "StFWStartAddress", "FWStartAddress", "FileFWStartAddress", "XA_FWStartAddress")
            ConvertiIndirizziCampo(dtb, "StShutDownTime", "", "", "XA_ShutDownTimeAddress")
        End If

        tableName = "TabCanInfo"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)

            ' ZeroReset is passed only here: a stored 0 in CanInfoTabAdr is treated like -1, so
            ' the record falls through to CanInfoAdr.
            ConvertiIndirizziCampo(dtb, "CanInfoTabAdr", "CanInfoAdr", "", "XA_Address", True)
            If dtb.ELVENODtbTableFieldExists("CanTabLen", index) Then
                dtb.ELVENODtbTableRemoveField(index)
            End If
        End If

        tableName = "TabCanMap"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)

            ConvertiIndirizziCampo(dtb, "StMapStartAddress", "MapStartAddress", "", "XA_MapStartAddress")
            ConvertiIndirizziCampo(dtb, "StMapStopAddress", "MapStopAddress", "", "XA_MapStopAddress")
            ConvertiIndirizziCampo(dtb, "STFlashMapStartAddress", "FlashMapStartAddress", "", "XA_FlashMapStartAddress")
            ' These fields go through ConvertiIndirizziAValoreCampo, so they become v(...) or
            ' e(...) expressions instead of prefixed values.
            ConvertiIndirizziAValoreCampo(dtb, "StMapLength", "MapLength", "XAV_MapLengthValue")
            ConvertiIndirizziAValoreCampo(dtb, "StPageLength", "PageLength", "XAV_PageLengthValue")
            ' The same source name appears in TabCanFW; each table gets its own
            ' XA_ShutDownTimeAddress because the helper acts only on the active table.
            ConvertiIndirizziCampo(dtb, "StShutDownTime", "", "", "XA_ShutDownTimeAddress")
        End If

        tableName = "TabConfig"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)

            ConvertiIndirizziCampo(dtb, "Start", "MapStartAddress", "", "XA_MapStartAddress")
            ConvertiIndirizziAValoreCampo(dtb, "Length", "", "XAV_MapLengthValue")
            ConvertiIndirizziCampo(dtb, "ResetECUSTAddress", "", "", "XA_ResetECUAddress")
        End If

        tableName = "Reset"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ConvertiIndirizziCampo(dtb, "Command_St_Address", "Command_ABS_Address", "", "XA_CommandAddress")
            ConvertiIndirizziCampo(dtb, "Check_St_Address", "Check_ABS_Address", "", "XA_CheckAddress")
        End If

        tableName = "TabDatalogger"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ConvertiIndirizziCampo(dtb, "DataBegin", "", "", "XA_DataBeginAddress")
            ConvertiIndirizziCampo(dtb, "DataEnd", "", "", "XA_DataEndAddress")
            ConvertiIndirizziCampo(dtb, "StartStop", "", "", "XA_StartStopAddress")
            ConvertiIndirizziCampo(dtb, "SetupBegin", "", "", "XA_SetupBeginAddress")
            ConvertiIndirizziCampo(dtb, "HeaderBegin", "", "", "XA_HeaderBeginAddress")
            ConvertiIndirizziCampo(dtb, "StopLoggerReq", "", "", "XA_StopLoggerReqAddress")
            ConvertiIndirizziCampo(dtb, "ClearLoggerDataReq", "", "", "XA_ClearLoggerDataReqAddress")
            ConvertiIndirizziCampo(dtb, "LoggerRun", "", "", "XA_LoggerRunAddress")
            ConvertiIndirizziCampo(dtb, "ChannelInfoBegin", "", "", "XA_ChannelInfoBeginAddress")
            ConvertiIndirizziCampo(dtb, "SpeedChannelSTAddress", "", "", "XA_SpeedChannelAddress")
            ConvertiIndirizziCampo(dtb, "ChannelInfoSize", "", "", "XA_ChannelInfoSizeAddress")
        End If

        tableName = "TabDownloadAddresses"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ConvertiIndirizziCampo(dtb, "StStartAddress", "StartAddress", "", "XA_StartAddress")
        End If

        tableName = "TabEngineOnOff"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ConvertiIndirizziCampo(dtb, "StatusStAddress", "", "", "XA_StatusAddress")
            ConvertiIndirizziCampo(dtb, "CommandStAddress", "", "", "XA_CommandAddress")
        End If


        tableName = "TabDiagReset"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ConvertiIndirizziCampo(dtb, "StAddress", "Address", "", "XA_Address")
        End If

        tableName = "TabCounterReset"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ' TabCounterReset uses ConvertiIndirizziCampoParola, which has no -1 marker and adds
            ' no prefixes.
            ConvertiIndirizziCampoParola(dtb, "StAddress", "Address", "XA_Address")
        End If

        tableName = "TabLearn"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ' Start here goes straight to XAV_MapStartAddress, the name the 1.6.0 step gives to an
            ' XA_MapStartAddress field.
            ConvertiIndirizziAValoreCampo(dtb, "Start", "", "XAV_MapStartAddress")
            ConvertiIndirizziAValoreCampo(dtb, "Length", "", "XAV_MapLengthValue")
            ConvertiIndirizziCampo(dtb, "Reset", "", "", "XA_ResetAddress")
            ConvertiIndirizziCampo(dtb, "Enable", "", "", "XA_EnableAddress")

            ConvertiIndirizziAValoreCampo(dtb, "StOffsetTInjMap", "OffsetTInjMap", "XAV_OffsetTInjMapValue")
            ConvertiIndirizziAValoreCampo(dtb, "StOffsetTInjMapB", "OffsetTInjMapB", "XAV_OffsetTInjMapBValue")
            ConvertiIndirizziAValoreCampo(dtb, "StOffsetTInjMapC", "OffsetTInjMapC", "XAV_OffsetTInjMapCValue")
            ConvertiIndirizziAValoreCampo(dtb, "StOffsetTInjMap3D", "OffsetTInjMap3D", "XAV_OffsetTInjMap3DValue")
            ConvertiIndirizziAValoreCampo(dtb, "StOffsetActiveTinjMapByte", "OffsetActiveTinjMapByte", "XAV_OffsetActiveTinjMapByteValue")
            ConvertiIndirizziAValoreCampo(dtb, "StTypeMap", "OffsetTypeMap", "XAV_OffsetTypeMapValue")

            ConvertiIndirizziCampo(dtb, "StStartBoost", "StartBoost", "", "XA_StartBoostAddress")
            ConvertiIndirizziAValoreCampo(dtb, "StOffsetBoostMap", "OffsetBoostMap", "XAV_OffsetBoostMapValue")

            ConvertiIndirizziCampo(dtb, "StDefaultStatusAdr", "DefaultStatusAdr", "", "XA_DefaultStatusAddress")
            ConvertiIndirizziCampo(dtb, "ResetFuelLearn", "", "", "XA_ResetFuelLearnAddress")
            ConvertiIndirizziCampo(dtb, "ResetBoostLearn", "", "", "XA_ResetBoostLearnAddress")
            ConvertiIndirizziCampo(dtb, "ResetKnockLearn", "", "", "XA_ResetKnockLearnAddress")
            ConvertiIndirizziCampo(dtb, "ThrottlePositionLearn", "", "", "XA_ThrottlePositionLearnAddress")
            ConvertiIndirizziCampo(dtb, "ExhaustValvePosition", "", "", "XA_ExhaustValvePositionAddress")
            ConvertiIndirizziCampo(dtb, "PowerChamberPosition", "", "", "XA_PowerChamberPositionAddress")
            ConvertiIndirizziCampo(dtb, "ResetAll", "", "", "XA_ResetAllAddress")
            ConvertiIndirizziCampo(dtb, "UpdateFuelLearn", "", "", "XA_UpdateFuelLearnAddress")
        End If
    End Sub

    ''' <summary>
    ''' 1.6.0 step. In TabLearn, an XA_MapStartAddress field is renamed XAV_MapStartAddress and each
    ''' record's value is wrapped in v(...), e.g. 1234 becomes v(1234), the same form
    ''' ConvertiIndirizziAValoreCampo writes. Records are visited from 1 to RecordsCount by moving
    ''' the records pointer, which the default indexer then reads and writes.
    ''' </summary>
    Private Sub RenameMapStartAddressField(ByRef dtb As EFITBaseNET)
        Dim tableName As String = "TabLearn", fieldIndex As Integer, recordIndex As Integer

        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)

            If dtb.ELVENODtbTableFieldExists("XA_MapStartAddress", fieldIndex) Then
                dtb.ELVENODtbRenameField(fieldIndex, "XAV_MapStartAddress")
                For recordIndex = 1 To dtb.ELVENODtbTableRecordsCount
                    dtb.ELVENODtbTableRecordsPointerOut = recordIndex
                    dtb("XAV_MapStartAddress") = "v(" & dtb("XAV_MapStartAddress") & ")"
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds XA_FieldName to the active table and fills it from up to three source fields, where -1
    ''' marks an empty value and an empty name means that source is not used. In each record a St
    ''' value other than -1 wins: a value of 0 or more is written as * plus the text, a negative one
    ''' as its absolute value. Otherwise an Abs value other than -1 is copied, and after that a File
    ''' value other than -1 is written with a + prefix. With nothing usable the field gets an empty
    ''' string.
    ''' </summary>
    Public Sub ConvertiIndirizziCampo(ByRef dtb As EFITBaseNET, StFieldName As String, AbsFieldName As String, FileFieldName As String, XA_FieldName As String, Optional ZeroReset As Boolean = False)
        Dim StFieldExists As Boolean, AbsFieldExists As Boolean, FileFieldExists As Boolean
        Dim StFieldValue As String, AbsFieldValue As String, FileFieldValue As String
        Dim XA_FieldValue As String
        Dim FieldIndex As Integer

        'verifichino l'esistenza dei campi
        If StFieldName <> "" AndAlso dtb.ELVENODtbTableFieldExists(StFieldName, FieldIndex) Then StFieldExists = True

        If AbsFieldName <> "" AndAlso dtb.ELVENODtbTableFieldExists(AbsFieldName, FieldIndex) Then AbsFieldExists = True

        If FileFieldName <> "" AndAlso dtb.ELVENODtbTableFieldExists(FileFieldName, FieldIndex) Then FileFieldExists = True
        StFieldValue = "" : AbsFieldValue = "" : FileFieldValue = "" : XA_FieldValue = ""

        ' Nothing happens unless at least one source field exists and the target does not, which
        ' makes the call a no-op on a table already converted.
        If (StFieldExists Or AbsFieldExists Or FileFieldExists) And dtb.ELVENODtbTableFieldExists(XA_FieldName, 0) = False Then
            'aggiunso al Db il campo Xa
            dtb.ELVENODtbTableAddField(XA_FieldName, 10, 255)
            'scorro le regehe del db
            For I As Integer = 1 To dtb.ELVENODtbTableRecordsCount
                ' The records pointer selects the record that the default indexer reads and
                ' writes, so it is moved before any source value is read and before the target is
                ' written.
                dtb.ELVENODtbTableRecordsPointerOut() = I
                XA_FieldValue = ""
                If StFieldExists Then
                    StFieldValue = dtb(StFieldName)
                    If StFieldValue <> "-1" Then
                        ' With ZeroReset, a St of 0 becomes the -1 marker so the Abs and File
                        ' fields below are consulted instead.
                        If StFieldValue = "0" And ZeroReset Then
                            XA_FieldValue = ""
                            StFieldValue = "-1"
                        ElseIf Val(StFieldValue) >= 0 Then
                            XA_FieldValue = "*" & StFieldValue 'VEDERE *
                        Else
                            ' Str puts a leading space before non-negative numbers, which Trim
                            ' removes: -200 gives 200 after Math.Abs, Str gives " 200" and Trim
                            ' gives 200.
                            XA_FieldValue = Trim(Str(Math.Abs(Val(StFieldValue))))  'SOTTRARRE
                        End If
                    End If
                Else
                    StFieldValue = "-1"
                End If
                ' Reached when St is absent, is -1 or was reset by ZeroReset; a usable St value
                ' skips the Abs and File fields entirely.
                If StFieldValue = "-1" Then
                    If AbsFieldExists Then  'Abs
                        AbsFieldValue = dtb(AbsFieldName)
                        If AbsFieldValue <> "-1" Then  'Non è nullo
                            XA_FieldValue = AbsFieldValue
                        End If
                    End If
                    ' File is consulted only when the Abs value read is -1: with St -1, Abs -1 and
                    ' File 12 the result is +12, and with File -1 as well it stays empty.
                    If AbsFieldValue = "-1" Then
                        If FileFieldExists Then 'File
                            FileFieldValue = dtb(FileFieldName)
                            If FileFieldValue <> "-1" Then XA_FieldValue = "+" & FileFieldValue
                        End If
                    End If
                End If
                'imposto il valore del campo Xa
                dtb(XA_FieldName) = XA_FieldValue
            Next
        End If
    End Sub

    ''' <summary>
    ''' No -1 marker and no prefixes here. Each record takes the St text if not empty, then the Abs
    ''' text if not empty, so Abs wins when both are set. Example: St 10 and Abs 20 give 20; St 10
    ''' and an empty Abs give 10. A -1 is copied as it stands.
    ''' </summary>
    Public Sub ConvertiIndirizziCampoParola(ByRef dtb As EFITBaseNET, StFieldName As String, AbsFieldName As String, XA_FieldName As String)
        Dim StFieldExists As Boolean, AbsFieldExists As Boolean
        Dim StFieldValue As String = ""
        Dim AbsFieldValue As String
        Dim XA_FieldValue As String = ""
        Dim FieldIndex As Integer

        If StFieldName <> "" AndAlso dtb.ELVENODtbTableFieldExists(StFieldName, FieldIndex) Then StFieldExists = True

        If AbsFieldName <> "" AndAlso dtb.ELVENODtbTableFieldExists(AbsFieldName, FieldIndex) Then AbsFieldExists = True

        ' Same guard as ConvertiIndirizziCampo: skipped when no source field exists or the target
        ' field already does.
        If (StFieldExists Or AbsFieldExists) And dtb.ELVENODtbTableFieldExists(XA_FieldName, 0) = False Then
            'aggiunso al Db il campo Xa
            dtb.ELVENODtbTableAddField(XA_FieldName, 10, 255)
            'scorro le regehe del db
            For I As Integer = 1 To dtb.ELVENODtbTableRecordsCount
                dtb.ELVENODtbTableRecordsPointerOut() = I
                XA_FieldValue = ""
                If StFieldExists Then
                    StFieldValue = dtb(StFieldName)
                    If StFieldValue <> "" Then XA_FieldValue = StFieldValue
                End If
                If AbsFieldExists Then
                    AbsFieldValue = dtb(AbsFieldName)
                    If AbsFieldValue <> "" Then XA_FieldValue = AbsFieldValue
                End If
                'imposto il valore del campo Xa
                dtb(XA_FieldName) = XA_FieldValue
            Next
        End If
    End Sub

    ''' <summary>
    ''' A St value other than -1 becomes v(*text), and an Abs value other than -1 becomes e(text).
    ''' Abs is checked last, so it replaces the St result when both are usable. Example: St 8, Abs
    ''' -1 gives v(*8); St 8, Abs 256 gives e(256); both -1 give an empty string. Negative St values
    ''' are not made positive here, so -5 becomes v(*-5).
    ''' </summary>
    Public Sub ConvertiIndirizziAValoreCampo(ByRef dtb As EFITBaseNET, StFieldName As String, AbsFieldName As String, XA_FieldName As String, Optional ZeroReset As Boolean = False)
        Dim StFieldExists As Boolean, AbsFieldExists As Boolean
        Dim StFieldValue As String, AbsFieldValue As String, XA_FieldValue As String
        Dim FieldIndex As Integer

        If StFieldName <> "" AndAlso dtb.ELVENODtbTableFieldExists(StFieldName, FieldIndex) Then StFieldExists = True

        If AbsFieldName <> "" AndAlso dtb.ELVENODtbTableFieldExists(AbsFieldName, FieldIndex) Then AbsFieldExists = True
        StFieldValue = "" : AbsFieldValue = "" : XA_FieldValue = ""

        If (StFieldExists Or AbsFieldExists) And dtb.ELVENODtbTableFieldExists(XA_FieldName, 0) = False Then
            'aggiunso al Db il campo Xa
            dtb.ELVENODtbTableAddField(XA_FieldName, 10, 255)

            'scorro le regehe del db
            For I As Integer = 1 To dtb.ELVENODtbTableRecordsCount
                dtb.ELVENODtbTableRecordsPointerOut() = I
                XA_FieldValue = ""

                If StFieldExists Then
                    StFieldValue = dtb(StFieldName)
                    If StFieldValue <> "-1" Then
                        ' With ZeroReset a 0 is left empty; none of the calls in this class pass
                        ' ZeroReset to this method.
                        If StFieldValue = "0" And ZeroReset Then
                            XA_FieldValue = ""
                            StFieldValue = "-1"
                        Else
                            XA_FieldValue = "v(*" & StFieldValue & ")"
                        End If
                    End If
                Else
                    StFieldValue = "-1"
                End If

                If AbsFieldExists Then
                    AbsFieldValue = dtb(AbsFieldName)
                    If AbsFieldValue <> "-1" Then
                        XA_FieldValue = "e(" & AbsFieldValue & ")"
                    End If
                End If
                'imposto il valore del campo Xa
                dtb(XA_FieldName) = XA_FieldValue
            Next
        End If
    End Sub

    ''' <summary>
    ''' 1.0.3 step. The bit rate is read from CANLineSettings and then from PrgProgrammerHeader, so
    ''' the latter wins when both have the field. The value is then written to CANLineSettings, and
    ''' the table is created if it is absent.
    ''' </summary>
    Private Sub MoveBitRateToCanLineSettings(ByRef dtb As EFITBaseNET)
        Dim bitRate As Integer
        Dim tableName As String = "CANLineSettings"
        If dtb.ELVENODtbTableExists(tableName, 0) Then
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            If dtb.ELVENODtbTableFieldExists("BitRate", 0) Then
                bitRate = dtb("BitRate")
            End If
        End If

        If dtb.ELVENODtbTableExists("PrgProgrammerHeader", 0) Then
            dtb.ELVENODtbSetActiveTable("PrgProgrammerHeader", 0, False)
            If dtb.ELVENODtbTableFieldExists("BitRate", 0) Then
                bitRate = dtb("BitRate")
            End If
        End If

        ' For an Integer, comparing to Nothing compares to 0, so a bit rate that is zero or was
        ' never read becomes 1000.
        If bitRate = Nothing Then
            bitRate = 1000
        End If
        tableName = "CANLineSettings"
        If dtb.ELVENODtbTableExists(tableName, 0) = False Then
            dtb.ELVENODtbAddTable(tableName)
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ' Record 1 and field 1 of the new table are removed before BitRate is added; the write
            ' by field index 1 below relies on BitRate then being the first field.
            dtb.ELVENODtbTableRemoveRecord(1, 0)

            dtb.ELVENODtbTableRemoveField(1)
            dtb.ELVENODtbTableAddField("BitRate", 4, 4)


            ' One record is added and the pointer is set to it, so the value lands in record 1.
            dtb.ELVENODtbTableAddRecord(0)
            dtb.ELVENODtbTableRecordsPointerOut = 1
            dtb.ELVENODtbTableRecordSetByIndex(1) = bitRate
        Else
            dtb.ELVENODtbSetActiveTable(tableName, 0, False)
            ' An existing table gets the value in record 1 through the field name.
            dtb.ELVENODtbTableRecordsPointerOut = 1
            dtb("BitRate") = bitRate
        End If
    End Sub

    ''' <summary>
    ''' 1.0.0 step for kind 3: drops the Baud and CAN_Id tables when present and deletes every
    ''' Settings record whose Section is one of four names.
    ''' </summary>
    Private Sub RemoveOldCommSettings(ByRef dtb As EFITBaseNET)
        Dim tableIndex As Integer, recordRemoved As Boolean
        If dtb.ELVENODtbTableExists("Baud", tableIndex) Then
            dtb.ELVENODtbRemoveTable(tableIndex)
        End If
        If dtb.ELVENODtbTableExists("CAN_Id", tableIndex) Then
            dtb.ELVENODtbRemoveTable(tableIndex)
        End If
        If dtb.ELVENODtbTableExists("Settings", 0) Then
            dtb.ELVENODtbSetActiveTable("Settings", 0, False)
            ' After each deletion the scan restarts from record 1, because removal shifts later
            ' records down and the For bound was fixed when the loop began. The outer loop ends on
            ' a pass that deletes nothing. Example: matches at records 2 and 3 take three passes;
            ' the first removes 2, the second finds the former record 3 now at 2, and the third
            ' finds none.
            Do
                recordRemoved = False
                For I As Integer = 1 To dtb.ELVENODtbTableRecordsCount
                    dtb.ELVENODtbTableRecordsPointerOut() = I

                    Select Case dtb("Section")
                        Case "CommDevice", "AutoLogto2D", "Port Setup", "Transmission Setup"
                            dtb.ELVENODtbTableRemoveRecord(I, 0)
                            recordRemoved = True
                            Exit For
                    End Select
                Next
            Loop While recordRemoved
        End If
    End Sub

    'aggiorna le tabelle in base al flag versione
    Public Sub InternalUpdateXdb(ByRef dtb As EFITBaseNET)
        ' Flag 10 selects the file kind. Kind 2 targets 1.6.0 and kind 3 targets 1.0.0. Kinds 1, 4
        ' and 5, and any value not listed, leave NewRev at 0.0.0, which IsOlderVersion never
        ' reports as newer than anything, so no update or save happens for them.
        Dim FileVersionFlag As Byte = dtb.ELVENODtbGetFlag(10), PreviousRev As VersionInfo, NewRev As VersionInfo

        Select Case FileVersionFlag
            Case 2  ' DAT FILE
                NewRev.Major = 1
                NewRev.Minor = 6
                NewRev.Revision = 0
            Case 4  ' DBX FILE
                NewRev.Major = 0
                NewRev.Minor = 0
                NewRev.Revision = 0
            Case 3  ' DBT FILE FILE
                NewRev.Major = 1
                NewRev.Minor = 0
                NewRev.Revision = 0
            Case 5  ' DVX FILE FILE
                NewRev.Major = 0
                NewRev.Minor = 0
                NewRev.Revision = 0
            Case 1
                NewRev.Major = 0
                NewRev.Minor = 0
                NewRev.Revision = 0
        End Select

        'questa è la revisione attualmente memorizzata nel file
        PreviousRev.Major = dtb.ELVENODtbGetFlag(4)      '1 maggiori
        PreviousRev.Minor = dtb.ELVENODtbGetFlag(5)      '0 minori
        PreviousRev.Revision = dtb.ELVENODtbGetFlag(6)      '0 Revisioni

        ' Compares the revision stored in flags 4, 5 and 6 with the target. Only an older file is
        ' upgraded, marked as changed and saved, so a file already at the target is not written.
        ' Example: a kind 2 file at 1.0.3 runs the steps from 1.0.4 to 1.6.0 and is saved with
        ' flags 1, 6, 0.
        If IsOlderVersion(PreviousRev, NewRev) = True Then
            'ok qua è tutto confermato ora esegue gli aggiornamenti solo se necessari
            Select Case FileVersionFlag
                Case 2  ' DAT FILE
                    UpdateDatRevision(dtb, PreviousRev)
                Case 3  ' DBT FILE FILE
                    UpdateDbtRevision(dtb, PreviousRev)
                Case 1

                Case 4

                Case 5

            End Select
            ' The flags take the target revision, not the value the step chain left in
            ' PreviousRev; for kinds 2 and 3 the chains end at their targets, so the two agree.
            dtb.ELVENODtbSetFlag(4, NewRev.Major)
            dtb.ELVENODtbSetFlag(5, NewRev.Minor)
            dtb.ELVENODtbSetFlag(6, NewRev.Revision)
            dtb.DtbHasChanged = True
            dtb.ELVENODtbSave()
        End If
    End Sub

    ''' <summary>
    ''' Applies the ConvertiIndirizziCampo rules to a DataTable. Column presence replaces the field
    ''' lookups, and rows are 0-based and indexed directly instead of through a records pointer. The
    ''' new column comes from AggiungiCampo as a String with an empty default. It is skipped when no
    ''' source column exists or the target column is already present.
    ''' </summary>
    Public Sub ConvertiIndirizziCampo_InternoAXML(ByRef Tabella As DataTable, StFieldName As String, AbsFieldName As String, FileFieldName As String, XA_FieldName As String, Optional ZeroReset As Boolean = False)
        'tutto come prima, solo che la tabella è un datatable passato dalla chiamate
        Dim StFieldExists As Boolean, AbsFieldExists As Boolean, FileFieldExists As Boolean
        Dim StFieldValue As String = "", AbsFieldValue As String = "", FileFieldValue As String = "", XA_FieldValue As String = ""
        'verifichino l'esistenza dei campi
        If StFieldName <> "" AndAlso Tabella.Columns.Contains(StFieldName) = True Then StFieldExists = True
        If AbsFieldName <> "" AndAlso Tabella.Columns.Contains(AbsFieldName) = True Then AbsFieldExists = True
        If FileFieldName <> "" AndAlso Tabella.Columns.Contains(FileFieldName) = True Then FileFieldExists = True
        If (StFieldExists Or AbsFieldExists Or FileFieldExists) And Tabella.Columns.Contains(XA_FieldName) = False Then
            'aggiunso al Db il campo Xa
            Tabella.Columns.Add(AggiungiCampo(XA_FieldName, "System.String"))
            'scorro le regehe del db

            For I As Integer = 0 To Tabella.Rows.Count - 1
                XA_FieldValue = ""
                If StFieldExists Then
                    ' Cells are read into String variables, so each source value is compared as
                    ' text, with -1 as the empty marker.
                    StFieldValue = Tabella.Rows(I)(StFieldName)
                    If StFieldValue <> "-1" Then
                        If StFieldValue = "0" And ZeroReset Then
                            XA_FieldValue = ""
                            StFieldValue = "-1"
                        ElseIf Val(StFieldValue) >= 0 Then
                            XA_FieldValue = "*" & StFieldValue
                        Else
                            XA_FieldValue = Trim(Str(Math.Abs(Val(StFieldValue))))
                        End If
                    End If
                Else
                    StFieldValue = "-1"
                End If
                If StFieldValue = "-1" Then
                    If AbsFieldExists Then
                        AbsFieldValue = Tabella.Rows(I)(AbsFieldName)
                        If AbsFieldValue <> "-1" Then 'Non è nullo
                            XA_FieldValue = AbsFieldValue
                        End If
                    End If
                    If AbsFieldValue = "-1" Then
                        If FileFieldExists Then
                            FileFieldValue = Tabella.Rows(I)(FileFieldName)
                            If FileFieldValue <> "-1" Then XA_FieldValue = "+" & FileFieldValue
                        End If
                    End If
                End If
                'imposto il valore del campo Xa
                Tabella.Rows(I)(XA_FieldName) = XA_FieldValue

            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a column whose type is resolved from the type name by Type.GetType, with the column
    ''' name as its caption. The default is an empty string for System.String, False for
    ''' System.Boolean and 0 for any other name, so a caller passing another type name depends on 0
    ''' being a valid default for it.
    ''' </summary>
    Public Function AggiungiCampo(ByVal NameV As String, ByVal Typename As String) As DataColumn
        Dim mtype As Type
        Dim mrow As DataColumn

        mtype = Type.GetType(Typename)
        mrow = New DataColumn(NameV, mtype)
        mrow.Caption = NameV
        Select Case Typename
            Case "System.String"
                mrow.DefaultValue = ""
            Case "System.Boolean"
                mrow.DefaultValue = False
            Case Else
                mrow.DefaultValue = 0
        End Select

        Return mrow
    End Function

    ''' <summary>
    ''' Only sets the disposed flag; the class's fields are a Boolean and an Integer, so there is
    ''' nothing to release.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposed = False Then
        End If

        disposed = True
    End Sub

    ''' <summary>
    ''' Calls Dispose(True), then suppresses finalization for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)

    End Sub
#End Region

End Class
