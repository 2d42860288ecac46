' Writes one "part" of a data log to temporary binary files and then describes its channels. The
' constructor builds a channel index and opens one temp writer for timestamps, one per logged
' channel and one for an interleaved data block. Each call to WriteBinaryDataToCurrentPart appends
' one sample record across these writers, using CurrentPartControls and the Channels table, which
' must both be filled per channel before the first write. After logging, CloseBinaryWriters
' flushes the files, CreateBinarySerializationOfChannelTable stores record counts and sampling
' rates in the table and turns it into bytes, and Dispose deletes the temp files.
Imports GallaNor
Imports VallaLin
Imports System.IO
Imports System.Data
Namespace MelriZa
''' <summary>
''' One acquired sample. Index i of each value array belongs to channel i of the logger part, and
''' Tempo_Date is the sample's timestamp.
''' </summary>
Public Structure Acquisizione
    Public Tempo_Date As Date
    Public valoriDECU() As Double
    Public valoriS() As String
    Public valoriL() As ULong
    ''' <summary>
    ''' Sizes all three arrays to count entries, indices 0 to count-1, so one sample can hold a
    ''' value for each logged channel. Existing contents are discarded.
    ''' </summary>
    Public Sub Init(ByVal count As Integer)
        ReDim Me.valoriDECU(count - 1)
        ReDim Me.valoriS(count - 1)
        ReDim Me.valoriL(count - 1)
    End Sub
End Structure

Public Class LoggerPartClass
    Implements IDisposable


    Dim logMode As Integer
    Public EBL_Output_Flag As Boolean
    Public ETL_Output_Flag As Boolean
    ''' <summary>
    ''' When True, every record is also appended to DataBlockBinaryWriter, interleaving time and
    ''' channel values in a single stream.
    ''' </summary>
    Public MDF_Output_Flag As Boolean

    ''' <summary>
    ''' Time origin for the time channel. Each record stores its timestamp as seconds elapsed since
    ''' this value.
    ''' </summary>
    Dim logStartTime As Date


    ''' <summary>
    ''' Aligned by index with the Channels rows, ChannelsBinaryWriter and the Acquisizione value
    ''' arrays. The constructor creates the array with empty slots, so controls must be assigned
    ''' before writing.
    ''' </summary>
    Public CurrentPartControls() As CtrlWinClass
    ''' <summary>
    ''' Incremented once per written record. It becomes DataRecordCount and drives the average
    ''' sampling rate.
    ''' </summary>
    Public Parte_Records As Integer
    Public Channels As System.Data.DataTable

    Public Parte_DataInizio_Flag As Boolean = False
    ''' <summary>
    ''' Start and end of the part. Their difference, in seconds, is the divisor of the average
    ''' sampling rate.
    ''' </summary>
    Public Parte_DataInizio As DateTime
    Public Parte_UTCOffsetInMinutes As Integer
    Public Parte_DataFine As DateTime

    Public conteggioCanaliLoggati As Integer


    Public PartDir As String

    ''' <summary>
    ''' Minimum and maximum start at opposite extremes. If nothing narrows them, the serialized
    ''' table carries Double.MaxValue and Double.MinValue.
    ''' </summary>
    Public MinimumSamplingRate As Double
    Public MaximumSamplingRate As Double

    ''' <summary>
    ''' Receives one 8-byte Double per record: the elapsed seconds.
    ''' </summary>
    Public TimeBinaryWriter As BinaryWriter
    Public TimeBinaryWriterFileName As String
    ''' <summary>
    ''' One writer per logged channel, each backed by its own temp file whose name is kept at the
    ''' same index for later deletion.
    ''' </summary>
    Public ChannelsBinaryWriter() As BinaryWriter
    Public ChannelsBinaryWriterFileName() As String
    Public DataBlockBinaryWriter As BinaryWriter
    Public DataBlockBinaryWriterFileName As String


    Public LogTriggerTimeTicks() As Double
    Public Temp_ValoriDECU() As Double
    Public Temp_ValoriL() As ULong
    Public Temp_ValoriS() As String
    ''' <summary>
    ''' Setup order matters: the channel count from BuildLogEntryIndex must exist before every
    ''' per-channel array and writer can be sized. The writers open as soon as the object is built,
    ''' so every instance must be disposed to delete its temp files.
    ''' </summary>
    Public Sub New(ByVal LOGMODE_in As Integer, ByVal primafinestra As Integer, ByVal ultimafinestra As Integer, ByVal EBL_Output_Flag_in As Boolean, ByVal ETL_Output_Flag_in As Boolean, ByVal MDF_Output_Flag_in As Boolean, ByVal InizioLog_in As Date, ByRef index_table_log(,) As Integer)
        logMode = LOGMODE_in
        Me.EBL_Output_Flag = EBL_Output_Flag_in
        Me.ETL_Output_Flag = ETL_Output_Flag_in
        Me.MDF_Output_Flag = MDF_Output_Flag_in

        logStartTime = InizioLog_in

        MinimumSamplingRate = Double.MaxValue
        MaximumSamplingRate = Double.MinValue


        ' Fills index_table_log and returns how many channels this part logs. That count sets the
        ' size of every per-channel array below.
        conteggioCanaliLoggati = DisplayLogging.LogManager.BuildLogEntryIndex(index_table_log, False, primafinestra, ultimafinestra, logMode, logMode = LogModeEnum.STRIPCHARTSNAPSHOT, False)

        ' Scratch buffers sized to the channel count. With a count of 0, ReDim to -1 yields empty
        ' arrays.
        ReDim Me.Temp_ValoriDECU(conteggioCanaliLoggati - 1)
        ReDim Me.Temp_ValoriL(conteggioCanaliLoggati - 1)
        ReDim Me.Temp_ValoriS(conteggioCanaliLoggati - 1)

        ' Defines only the table's columns. Rows are not added here.
        CreateChannelsTable()

        ReDim CurrentPartControls(conteggioCanaliLoggati - 1)
        Parte_DataInizio_Flag = False
        Parte_DataInizio = Now
        Dim CurTZone As TimeSpan
        ' Offset of local time from UTC at this moment. At +1 hour, 3600 seconds / 60 gives 60
        ' minutes, stored as an Integer.
        CurTZone = TimeZoneInfo.Local.GetUtcOffset(DateTime.UtcNow)
        Parte_UTCOffsetInMinutes = CurTZone.TotalSeconds / 60
        Parte_DataFine = Parte_DataInizio
        Parte_Records = 0


        ' Each stream is opened with FileMode.Create, so a leftover file with the same name is
        ' truncated.
        TimeBinaryWriterFileName = TorriRix.FileSystem.GetECTTempFileName
        TimeBinaryWriter = New BinaryWriter(New FileStream(TimeBinaryWriterFileName, FileMode.Create, FileAccess.ReadWrite))
        ReDim ChannelsBinaryWriter(conteggioCanaliLoggati - 1)
        ReDim ChannelsBinaryWriterFileName(conteggioCanaliLoggati - 1)
        For i As Integer = 0 To conteggioCanaliLoggati - 1
            ChannelsBinaryWriterFileName(i) = TorriRix.FileSystem.GetECTTempFileName
            ChannelsBinaryWriter(i) = New BinaryWriter(New FileStream(ChannelsBinaryWriterFileName(i), FileMode.Create, FileAccess.ReadWrite))
        Next
        DataBlockBinaryWriterFileName = TorriRix.FileSystem.GetECTTempFileName
        DataBlockBinaryWriter = New BinaryWriter(New FileStream(DataBlockBinaryWriterFileName, FileMode.Create, FileAccess.ReadWrite))
        ' Leaves an empty array rather than Nothing, so its Length reads as 0.
        Array.Resize(LogTriggerTimeTicks, 0)

    End Sub
#Region "Dispose"
    'I tag this class so I know these objects can be disposed.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes a repeated Dispose a no-op.
        If (Not Me.disposed) Then
            If (disposing) Then
                ' Release any managed resource.
                For Each CC As ctrlwinclass In CurrentPartControls
                    ' The part owns its controls and disposes each one it holds. Empty slots are
                    ' skipped.
                    If CC Is Nothing Then
                    Else
                        CC.Dispose()
                    End If
                Next

                If Channels IsNot Nothing Then Channels.Dispose()

                ' Each writer is closed and then its temp file is deleted. Every failure is only
                ' logged, so cleanup goes on to the remaining writers and files.
                If TimeBinaryWriter IsNot Nothing Then
                    TimeBinaryWriter.Dispose()
                    If TimeBinaryWriter IsNot Nothing Then
                        Try
                            TimeBinaryWriter.Close()
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                        TimeBinaryWriter.Dispose()
                        Try
                            File.Delete(TimeBinaryWriterFileName)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    End If
                End If
                ' Loops over the array's actual bounds, so every per-channel temp file is removed
                ' even if CloseBinaryWriters already ran.
                For i As Integer = 0 To ChannelsBinaryWriter.GetUpperBound(0)
                    Dim C As BinaryWriter = ChannelsBinaryWriter(i)
                    If C IsNot Nothing Then
                        Try
                            C.Close()
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                        C.Dispose()
                        Try
                            File.Delete(ChannelsBinaryWriterFileName(i))
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    End If
                Next


                If DataBlockBinaryWriter IsNot Nothing Then
                    DataBlockBinaryWriter.Dispose()
                    If DataBlockBinaryWriter IsNot Nothing Then
                        Try
                            DataBlockBinaryWriter.Close()
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                        DataBlockBinaryWriter.Dispose()
                        Try
                            File.Delete(DataBlockBinaryWriterFileName)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    End If
                End If

            End If

            ' Release any unmanaged resources here. If disposing is false,
            ' only the following code is executed.

        End If
        ' Set whether or not disposing is True, so managed cleanup runs at most once.
        Me.disposed = True
    End Sub

    'Implement IDisposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs managed cleanup, including temp-file deletion, and then keeps the finalizer from
        ' running.
        Me.Dispose(True)
        ' Take yourself off of the Finalization queue
        ' to prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Finalize()
    End Sub
#End Region

    ''' <summary>
    ''' Guards Dispose(Boolean) against running its cleanup twice.
    ''' </summary>
    Protected disposed As Boolean = False

    ''' <summary>
    ''' Appends one record. The order is the time value, then channels 0 to count-2 by their current
    ''' size, then the last channel as a single byte. The MDF data block repeats this order in one
    ''' stream, so a reader must know each channel's size to walk it. Parte_Records grows by one per
    ''' call.
    ''' </summary>
    Public Sub WriteBinaryDataToCurrentPart(ByVal acq As Acquisizione)
        Dim VTmp1 As Double
        Dim BBXX As Byte
#Region "Writing the Time Channel"
        ' Converts both tick counts, subtracts them and divides by 1000. If the converted values
        ' differ by 2500, 2.5 is written.
        VTmp1 = (DisplayLogging.LogManager.TicksToMilliseconds(acq.Tempo_Date.Ticks) - DisplayLogging.LogManager.TicksToMilliseconds(logStartTime.Ticks)) / 1000
        TimeBinaryWriter.Write(VTmp1)
        If MDF_Output_Flag Then
            DataBlockBinaryWriter.Write(VTmp1)
        End If
#End Region
        ' Stops at count-2 because the last channel is written separately below as one byte.
        For vvv As Integer = 0 To conteggioCanaliLoggati - 2
            ' The size is read afresh for every record, so a channel's byte width can change while
            ' logging. LED controls are always written as 1 byte.
            Dim CSize As Integer = CurrentPartControls(vvv).VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)
            If CurrentPartControls(vvv).tipo = CtrlTypeEnum.CTRL_TIPO_LED Then
                CSize = 1
            End If
            ' Keeps the table's Size equal to the width of the most recent write, so readers of
            ' the serialized table see the current size.
            If CInt(Channels.Rows(vvv).Item("Size")) <> CSize Then Channels.Rows(vvv).Item("Size") = CSize
#Region "Writing the Data Channels"
            ' For this path only sizes 1, 4 and 8 produce output. Any other CSize writes nothing
            ' to this channel's file for the record. At size 1 only the low byte of valoriL is
            ' kept, so 300 is stored as 44. If a conversion throws, the message is logged and this
            ' channel gets no bytes for this record.
            If CurrentPartControls(vvv).RepresentationAndControlType = ECTBlockClass.DATA_INTEGER And CurrentPartControls(vvv).DtbELFVarType = ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.FloatType Then
                Select Case CSize
                    Case 1
                        Try
                            Dim bb As Byte = CByte(acq.valoriL(vvv) And &HFFUL)
                            ChannelsBinaryWriter(vvv).Write(bb)
                            If MDF_Output_Flag Then
                                DataBlockBinaryWriter.Write(bb)
                            End If
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Case 4
                        Try
                            ' Double to Single narrows the value to about 7 significant digits
                            ' before writing its 4 bytes.
                            Dim xx As Single = acq.valoriDECU(vvv)
                            ChannelsBinaryWriter(vvv).Write(xx)
                            If MDF_Output_Flag Then
                                DataBlockBinaryWriter.Write(xx)
                            End If
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Case 8
                        Try
                            Dim xx As Double = acq.valoriDECU(vvv)
                            ChannelsBinaryWriter(vvv).Write(xx)
                            If MDF_Output_Flag Then
                                DataBlockBinaryWriter.Write(xx)
                            End If
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                End Select
            Else
                ' Raw integer path: sizes 1, 2 and 4 are narrowed from valoriL and size 8 is
                ' written whole. Any other size writes nothing to the channel file.
                Select Case CSize
                    Case 1
                        Try
                            Dim bb As Byte = CByte(acq.valoriL(vvv) And &HFFUL)
                            ChannelsBinaryWriter(vvv).Write(bb)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Case 2
                        Try
                            ' If the value does not fit in 16 bits, the conversion throws. The
                            ' message is logged and no bytes are written for this channel in this
                            ' record.
                            Dim xxYY As UShort = acq.valoriL(vvv)
                            ChannelsBinaryWriter(vvv).Write(xxYY)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Case 4
                        Try
                            Dim wwVV As UInteger = acq.valoriL(vvv)
                            ChannelsBinaryWriter(vvv).Write(wwVV)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Case 8
                        Try
                            Dim qqZZ As ULong = acq.valoriL(vvv)
                            ChannelsBinaryWriter(vvv).Write(qqZZ)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                End Select
                ' For the MDF stream only, a channel with a non-identity custom scaling (G3 not 1
                ' or O3 not 0) is written as a scaled 8-byte Double. Other channels are written
                ' raw at the same width as their channel file.
                If MDF_Output_Flag Then
                    If CurrentPartControls(vvv).CustomScaling.G3 <> 1 Or CurrentPartControls(vvv).CustomScaling.O3 <> 0 Then
                        Try
                            ' The scaled value comes from the control's current
                            ' Valore_ULONG_DaDevice, not from acq.valoriL. It is first adjusted by
                            ' ForcePositive for the variable's size and signedness, then converted
                            ' by BintoingDouble_X.
                            Dim scaled As Double = CurrentPartControls(vvv).CustomScaling.BintoingDouble_X(EvneZa.ForcePositive(CurrentPartControls(vvv).Valore_ULONG_DaDevice, CurrentPartControls(vvv).VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), EvneZa.IsSigned(CurrentPartControls(vvv).RepresentationAndControlType)), CurrentPartControls(vvv).VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), EvneZa.IsSigned(CurrentPartControls(vvv).RepresentationAndControlType))
                            DataBlockBinaryWriter.Write(scaled)
                        Catch ex As Exception
                            CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                    Else
                        ' This repeats the raw channel-file encoding, so an unscaled channel has
                        ' the same width in both streams.
                        Select Case CSize
                            Case 1
                                Try
                                    Dim bb As Byte = CByte(acq.valoriL(vvv) And &HFFUL)
                                    DataBlockBinaryWriter.Write(bb)
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            Case 2
                                Try
                                    Dim xxYY As UShort = acq.valoriL(vvv)
                                    DataBlockBinaryWriter.Write(xxYY)
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            Case 4
                                Try
                                    Dim wwVV As UInteger = acq.valoriL(vvv)
                                    DataBlockBinaryWriter.Write(wwVV)
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            Case 8
                                Try
                                    Dim qqZZ As ULong = acq.valoriL(vvv)
                                    DataBlockBinaryWriter.Write(qqZZ)
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                        End Select
                    End If
                End If
            End If
#End Region
        Next
        ' The last channel is converted to a single Byte, whatever its configured size, and sits
        ' outside any Try block.
        BBXX = acq.valoriL(conteggioCanaliLoggati - 1)
        ChannelsBinaryWriter(conteggioCanaliLoggati - 1).Write(BBXX)
        If MDF_Output_Flag Then
            DataBlockBinaryWriter.Write(BBXX)
        End If
        ' Counted only after the whole record is written, so the count matches the number of time
        ' values.
        Parte_Records += 1
    End Sub

    ''' <summary>
    ''' Closes every writer, which flushes its buffered bytes to the temp files. The files stay on
    ''' disk until Dispose deletes them, and later writes fail because the writers are closed.
    ''' </summary>
    Public Sub CloseBinaryWriters()
        TimeBinaryWriter.Close()
        For i As Integer = 0 To conteggioCanaliLoggati - 1
            ChannelsBinaryWriter(i).Close()
        Next
        DataBlockBinaryWriter.Close()
    End Sub

    ''' <summary>
    ''' Builds the empty schema, one column per channel property. Defaults apply to rows added
    ''' later, for example Format "0.###", G3 1, Minimum Double.MaxValue and Maximum
    ''' Double.MinValue.
    ''' </summary>
    Private Sub CreateChannelsTable()
        Dim myDataColumn As DataColumn
        Channels = New DataTable("ChannelProperties")

        ' Create new DataColumn, set DataType, ColumnName 
        ' and add to DataTable.    
        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Name"
        myDataColumn.DataType = Type.GetType("System.String")
        myDataColumn.DefaultValue = ""
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "DisplayName"
        myDataColumn.DataType = Type.GetType("System.String")
        myDataColumn.DefaultValue = ""
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "DeviceName"
        myDataColumn.DataType = Type.GetType("System.String")
        myDataColumn.DefaultValue = ""
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "IDSymbolBase64"
        myDataColumn.DataType = Type.GetType("System.String")
        myDataColumn.DefaultValue = ""
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Unit"
        myDataColumn.DataType = Type.GetType("System.String")
        myDataColumn.AllowDBNull = True
        myDataColumn.DefaultValue = ""
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Format"
        myDataColumn.DataType = Type.GetType("System.String")
        myDataColumn.AllowDBNull = True
        myDataColumn.DefaultValue = "0.###"
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "G1"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "O1"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "G2"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "O2"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "G3"
        myDataColumn.DataType = Type.GetType("System.Double")
        ' G3 and O3 default to 1 and 0, which WriteBinaryDataToCurrentPart treats as no custom
        ' scaling.
        myDataColumn.DefaultValue = 1
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "O3"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Signed"
        myDataColumn.DataType = Type.GetType("System.Boolean")
        myDataColumn.DefaultValue = False
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Size"
        myDataColumn.DataType = Type.GetType("System.Int32")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Minimum"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = Double.MaxValue
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Maximum"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = Double.MinValue
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "EFIID"
        myDataColumn.DataType = Type.GetType("System.Int32")
        ' The string default "0" is converted to the column's Int32 type.
        myDataColumn.DefaultValue = "0"
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "IsNumeric"
        myDataColumn.DataType = Type.GetType("System.Boolean")
        myDataColumn.DefaultValue = False
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "IsFloat"
        myDataColumn.DataType = Type.GetType("System.Boolean")
        myDataColumn.DefaultValue = False
        Channels.Columns.Add(myDataColumn)


        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "DataRecordCount"
        myDataColumn.DataType = Type.GetType("System.Int32")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)


        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "VariableSamplingRate"
        myDataColumn.DataType = Type.GetType("System.Boolean")
        ' Every row defaults to a variable sampling rate. CreateBinarySerializationOfChannelTable
        ' also sets True explicitly.
        myDataColumn.DefaultValue = True
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "AverageSamplingRate"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "MinimumSamplingRate"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "MaximumSamplingRate"
        myDataColumn.DataType = Type.GetType("System.Double")
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn()
        myDataColumn.ColumnName = "Managed"
        myDataColumn.DataType = Type.GetType("System.Boolean")
        ' The integer default 0 is converted to the Boolean column type as False.
        myDataColumn.DefaultValue = 0
        Channels.Columns.Add(myDataColumn)

    End Sub

    ''' <summary>
    ''' Stores per-part statistics in every channel row, then returns the whole table as
    ''' BinaryFormatter bytes through buffer, which is reallocated to the exact serialized length.
    ''' </summary>
    Public Sub CreateBinarySerializationOfChannelTable(ByRef buffer() As Byte)
        Dim GlobalCampionamentoMedio As Double = 1
        ' Average rate = (records - 1) / duration in seconds, since N samples span N-1 intervals.
        ' For example, 101 records over 10 seconds gives 10. If the start and end times are equal,
        ' the rate stays 1, avoiding a division by zero.
        If ((DisplayLogging.LogManager.TicksToMilliseconds(Parte_DataFine.Ticks) - DisplayLogging.LogManager.TicksToMilliseconds(Parte_DataInizio.Ticks)) / 1000) <> 0 Then GlobalCampionamentoMedio = (Parte_Records - 1) / ((DisplayLogging.LogManager.TicksToMilliseconds(Parte_DataFine.Ticks) - DisplayLogging.LogManager.TicksToMilliseconds(Parte_DataInizio.Ticks)) / 1000)
        ' Every channel gets the same statistics, because all channels share one time base and one
        ' record count.
        For i = 0 To Channels.Rows.Count - 1
            Channels.Rows(i)("DataRecordCount") = Parte_Records
            Channels.Rows(i)("VariableSamplingRate") = True
            Channels.Rows(i)("AverageSamplingRate") = GlobalCampionamentoMedio
            Channels.Rows(i)("MinimumSamplingRate") = MinimumSamplingRate
            Channels.Rows(i)("MaximumSamplingRate") = MaximumSamplingRate
        Next


        Dim Stream As New MemoryStream
        ' The result can only be read back by a BinaryFormatter deserializing a DataTable.
        Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        formatter.Serialize(Stream, Channels)
        ' Upper bound is Length-1, so the buffer holds exactly the serialized bytes. The stream is
        ' rewound first, because Serialize leaves the position at the end.
        ReDim buffer(Stream.Length - 1)
        Stream.Seek(0, SeekOrigin.Begin)
        Stream.Read(buffer, 0, Stream.Length)
        Stream.Close()
    End Sub
End Class
End Namespace
