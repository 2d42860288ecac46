' Fills one row of a "Devices" summary table from the tables of a single device's DataSet, and
' filters calibration rows by a boolean column. FillDeviceRow picks the device row by index, then
' checks whether each source table and column exists before copying it, so anything missing falls
' back to a default or leaves the field as it was. Calibration counts for each software category
' come from RicavaInsiemi_download_upload_editable_exportable, which receives a fresh
' CalibrationTypeCount object; the counts are then copied into the row. All of the filling runs
' inside one Try, so the first failure ends it and is only logged. Dispose does nothing but set
' the disposed flag.
Imports LandaVik
Imports IxneLor
Imports IxneLor.AdditionalResources
Imports GallaNor
Imports ECTDbClassLibrary.SNDBClass
Imports ECTDbClassLibrary.SNDBDataSet

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo
    Implements IDisposable

    ''' <summary>
    ''' Column name shared by the Devices row and the ELFData table, so the comparison and copy in
    ''' the ELF block use the same key on both sides.
    ''' </summary>
    Public Const ElfEstNameIndevices As String = "ELFName"

#Region "metodi di lettura dei carichi di lavoro delle tabelle"

	''' <summary>
	''' dataset_tabelle must hold a "Devices" table and deviceIndex must be a valid row position in
	''' it. dataset_tabella holds the per-device tables read here. generateexceptions decides
	''' whether a failure is also written to the error log, and alsoxml decides whether
	''' OscilloscopeEnable is touched at all.
	''' </summary>
	Private Sub FillDeviceRow(ByVal dataset_tabelle As DataSet, ByVal deviceIndex As Integer, ByVal dataset_tabella As DataSet, ByVal generateexceptions As Boolean, ByVal alsoxml As Boolean)

		' This lookup is outside the Try, so a missing Devices table or an out-of-range index is
		' thrown to the caller instead of being logged.
		Dim datarow_Devices As DataRow = dataset_tabelle.Tables("Devices").Rows(deviceIndex)


		' Assignments run in order until the first exception. Typical causes are Rows(0) on an
		' empty table, or a cast of DBNull or out-of-range data. Fields written before the failure
		' keep their new values, and every later field keeps whatever the row already held.
		Try
			' Only the first Version row is read, and each of the four fields checks for the table
			' on its own.
			If dataset_tabella.Tables.Contains("Version") Then datarow_Devices("Version_Major") = CType(dataset_tabella.Tables("Version").Rows(0)("Major"), Integer)
			If dataset_tabella.Tables.Contains("Version") Then datarow_Devices("Version_Minor") = CType(dataset_tabella.Tables("Version").Rows(0)("Minor"), Integer)
			If dataset_tabella.Tables.Contains("Version") Then datarow_Devices("Version_Build") = CType(dataset_tabella.Tables("Version").Rows(0)("Build"), Integer)
			If dataset_tabella.Tables.Contains("Version") Then datarow_Devices("Version_Revision") = CType(dataset_tabella.Tables("Version").Rows(0)("Revision"), Integer)

            ' Description taken here from TabCan can later be replaced by the ELF identification
            ' string in the ELFData block below.
            If dataset_tabella.Tables.Contains("TabCan") Then
                datarow_Devices("Description") = CType(dataset_tabella.Tables("TabCan").Rows(0)("Descrizione"), String)
            ElseIf dataset_tabella.Tables.Contains("TabCan") Then
                datarow_Devices("Description") = CType(dataset_tabella.Tables("TabCan").Rows(0)("Descrizione"), String)
            End If

            ' Each CAN identifier column is optional and is copied only when CAN_Id has it. Row 0
            ' must still exist, otherwise the Catch is reached.
            If dataset_tabella.Tables.Contains("CAN_Id") Then

                If dataset_tabella.Tables("CAN_Id").Columns.Contains("App_Extended_CAN_Id_Flag") Then
                    ' The flag is copied without a cast, so the type of the Devices column decides
                    ' how the value is converted.
                    datarow_Devices("App_Extended_CAN_Id_Flag") = dataset_tabella.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag")
                End If

                If dataset_tabella.Tables("CAN_Id").Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
                    datarow_Devices("Kernel_Extended_CAN_Id_Flag") = dataset_tabella.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag")
                End If

                If dataset_tabella.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                    datarow_Devices("ToEcu_App_CAN_Id") = CType(dataset_tabella.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"), String)
                End If

                If dataset_tabella.Tables("CAN_Id").Columns.Contains("App_CAN_Id") Then
                    datarow_Devices("App_CAN_Id") = CType(dataset_tabella.Tables("CAN_Id").Rows(0)("App_CAN_Id"), String)
                End If


                ' The multi-device strings start with the CAN_Id values and then append each
                ' CAN_Id_List value, with every entry followed by a space. For example, App_CAN_Id
                ' "100" plus list rows "101" and "102" gives "100 101 102 ". If CAN_Id lacks the
                ' column, the string begins empty.
                If dataset_tabella.Tables.Contains("CAN_Id_List") Then
                    Dim sToEcu_App_CAN_Id As String = ""
                    Dim sApp_CAN_Id As String = ""

                    If dataset_tabella.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                        sToEcu_App_CAN_Id = CType(dataset_tabella.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"), String) & " "
                    End If

                    If dataset_tabella.Tables("CAN_Id").Columns.Contains("App_CAN_Id") Then
                        sApp_CAN_Id = CType(dataset_tabella.Tables("CAN_Id").Rows(0)("App_CAN_Id"), String) & " "
                    End If

                    For Each dataRow_CAN_Id_List As DataRow In dataset_tabella.Tables("CAN_Id_List").Rows
                        If dataset_tabella.Tables("CAN_Id_List").Columns.Contains("ToEcu_App_CAN_Id") Then sToEcu_App_CAN_Id &= CType(dataRow_CAN_Id_List("ToEcu_App_CAN_Id"), String) & " "
                        If dataset_tabella.Tables("CAN_Id_List").Columns.Contains("App_CAN_Id") Then sApp_CAN_Id &= CType(dataRow_CAN_Id_List("App_CAN_Id"), String) & " "
                    Next

                    ' These two fields are written only when both CAN_Id and CAN_Id_List exist,
                    ' because this block is nested inside the CAN_Id check.
                    datarow_Devices("ToEcu_App_CAN_Id_MultiDevice") = sToEcu_App_CAN_Id
                    datarow_Devices("App_CAN_Id_MultiDevice") = sApp_CAN_Id

                End If


                If dataset_tabella.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                    datarow_Devices("ToEcu_Kernel_CAN_Id") = CType(dataset_tabella.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id"), String)
                End If

                If dataset_tabella.Tables("CAN_Id").Columns.Contains("Kernel_CAN_Id") Then
                    datarow_Devices("Kernel_CAN_Id") = CType(dataset_tabella.Tables("CAN_Id").Rows(0)("Kernel_CAN_Id"), String)
                End If

            End If

            ' CommunicationLineSettings takes precedence over CANLineSettings. When neither table
            ' exists, none of the bitrate or line fields are touched.
            If dataset_tabella.Tables.Contains("CommunicationLineSettings") Then

                ' The value 1000 is the fallback for any bitrate column that is absent.
                Dim Bitrate As Integer = 1000
                Dim DataBitrate As Integer = 1000
                Dim BitrateKernel As Integer = 1000
                Dim dataBitrateKernel As Integer = 1000
                    If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
                        Bitrate = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("BitRate"), Integer)
                    End If

                ' A missing DataBitRate mirrors the nominal BitRate, so BitRate 500 gives
                ' DataBitRate 500. The kernel pair follows the same rule on its own: a missing
                ' BitRate_Kernel stays 1000 whatever the main BitRate is.
                If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate") Then
                    DataBitrate = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("DataBitRate"), Integer)
                Else
                    DataBitrate = Bitrate
                End If

                If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
                    BitrateKernel = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel"), Integer)
                End If

                If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("DataBitRate_Kernel") Then
                    dataBitrateKernel = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("DataBitRate_Kernel"), Integer)
                Else
                    dataBitrateKernel = BitrateKernel
                End If

                ' Configured bitrates are stored as strings, while the applied bitrates further
                ' down are stored as integers.
                datarow_Devices("BitRate") = CType(Bitrate, String)
                datarow_Devices("DataBitRate") = CType(DataBitrate, String)
                datarow_Devices("BitRate_Kernel") = CType(BitrateKernel, String)
                datarow_Devices("DataBitRate_Kernel") = CType(dataBitrateKernel, String)

                ' Applied rates default to the configured rates and are overridden only when their
                ' own columns are present.
                Dim Applied_BitRate As Integer = Bitrate
                Dim Applied_BitRate_Kernel As Integer = BitrateKernel
                If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate") Then
                    Applied_BitRate = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate"), Integer)
                End If
                If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate_Kernel") Then
                    Applied_BitRate_Kernel = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel"), Integer)
                End If

                datarow_Devices("Applied_BitRate") = Applied_BitRate
                datarow_Devices("Applied_BitRate_Kernel") = Applied_BitRate_Kernel

                ' Line and Line_Kernel are left unchanged when their columns are missing.
                If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                    datarow_Devices("Line") = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("Line"), String)
                End If

                If dataset_tabella.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                    datarow_Devices("Line_Kernel") = CType(dataset_tabella.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"), String)
                End If

            ElseIf dataset_tabella.Tables.Contains("CANLineSettings") Then

                ' This table has no data-bitrate or applied-bitrate columns, so the data and
                ' applied rates are copied from the nominal rates read here.
                Dim Bitrate As Integer = 1000
                Dim dataBitrate As Integer = 1000
                Dim BitrateKernel As Integer = 1000
                Dim dataBitrateKernel As Integer = 1000
                If dataset_tabella.Tables("CANLineSettings").Columns.Contains("BitRate") Then
                    Bitrate = CType(dataset_tabella.Tables("CANLineSettings").Rows(0)("BitRate"), Integer)
                End If

                dataBitrate = Bitrate

                If dataset_tabella.Tables("CANLineSettings").Columns.Contains("BitRate_Kernel") Then
                    BitrateKernel = CType(dataset_tabella.Tables("CANLineSettings").Rows(0)("BitRate_Kernel"), Integer)
                End If

                dataBitrateKernel = BitrateKernel

                datarow_Devices("BitRate") = CType(Bitrate, String)
                datarow_Devices("DataBitRate") = CType(dataBitrate, String)
                datarow_Devices("BitRate_Kernel") = CType(BitrateKernel, String)
                datarow_Devices("DataBitRate_Kernel") = CType(dataBitrateKernel, String)

                Dim Applied_BitRate As Integer = Bitrate
                Dim Applied_BitRate_Kernel As Integer = BitrateKernel

                datarow_Devices("Applied_BitRate") = Applied_BitRate
                datarow_Devices("Applied_BitRate_Kernel") = Applied_BitRate_Kernel

                ' With this table both line fields are always set to the string the helper gives
                ' for CommunicationLineType.NONE.
                datarow_Devices("Line") = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.NONE)
                datarow_Devices("Line_Kernel") = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.NONE)

            End If

            ' These flags depend only on whether the table exists; an empty table still sets them
            ' to True.
            datarow_Devices("Reset") = dataset_tabella.Tables.Contains("Reset")

            datarow_Devices("DiagReset") = dataset_tabella.Tables.Contains("TabDiagReset")

            datarow_Devices("DiagOut") = dataset_tabella.Tables.Contains("TabDiagOUT")

            datarow_Devices("CounterReset") = dataset_tabella.Tables.Contains("TabCounterReset")

            datarow_Devices("Datalogger") = dataset_tabella.Tables.Contains("TabDatalogger")

            datarow_Devices("EngineOnOff") = dataset_tabella.Tables.Contains("TabEngineOnOff")

				' When alsoxml is False, OscilloscopeEnable keeps its previous value in the row.
				If alsoxml Then
					datarow_Devices("OscilloscopeEnable") = dataset_tabella.Tables.Contains("TabOscilloscope")
				End If

            ' MultiDevice needs only CAN_Id_List. The multi-device CAN strings above also need
            ' CAN_Id.
            datarow_Devices("MultiDevice") = dataset_tabella.Tables.Contains("CAN_Id_List")

            ' Unlike the presence flags above, DownloadAddresses also requires the table to have
            ' at least one row.
            If dataset_tabella.Tables.Contains("TabDownloadAddresses") Then
                datarow_Devices("DownloadAddresses") = CType(dataset_tabella.Tables("TabDownloadAddresses").Rows.Count > 0, Boolean)
            Else
                datarow_Devices("DownloadAddresses") = CType(0, Boolean)
            End If

            ' These flags are cleared before the MemoryMap scan, so they end up True only when
            ' some row sets them.
            datarow_Devices("ConfigMap") = CType(0, Boolean)
                datarow_Devices("Learn") = False 'ad essere aggiunto in caso di pezzo learn
                datarow_Devices("LearnProg") = False 'ad essere aggiunto in caso di pezzo learn
                datarow_Devices("LearnEnable") = False 'ad essere aggiunto in caso di pezzo learn

                ' CustomCalibration is an optional column of the Devices table and is written only
                ' when the table has it.
                If dataset_tabelle.Tables("Devices").Columns.Contains("CustomCalibration") Then
                    datarow_Devices("CustomCalibration") = CType(0, Boolean)
                End If

                ' Each flag turns True as soon as any MemoryMap row matches, and nothing in the
                ' loop resets it. CalibrationType 4 sets CustomCalibration and 3 sets ConfigMap.
                ' LearnEnable and XA_EnableAddress are cast directly, so a DBNull in either goes
                ' to the Catch, while XA_LearnStartAddress is read through StringaNonNull.
                If dataset_tabella.Tables.Contains("MemoryMap") Then
                    For Each row As DataRow In dataset_tabella.Tables("MemoryMap").Rows
                        If dataset_tabelle.Tables("Devices").Columns.Contains("CustomCalibration") Then
                            If CType(row("CalibrationType"), Integer) = 4 Then
                                datarow_Devices("CustomCalibration") = True
                            End If
                        End If
                        If CType(row("CalibrationType"), Integer) = 3 Then 'CONFIGMAP
                            datarow_Devices("ConfigMap") = True
                        End If
                        If CType(row("LearnEnable"), Boolean) = True Then
                            datarow_Devices("Learn") = True 'ad essere aggiunto in caso di pezzo learn
                        End If
                        If StringaNonNull(row, "XA_LearnStartAddress") <> "" Then
                            datarow_Devices("LearnProg") = True
                        End If
                        If CType(row("XA_EnableAddress"), String) <> "" Then
                            datarow_Devices("LearnEnable") = True 'ad essere aggiunto in caso di pezzo learn
                        End If

                    Next

                End If

                If dataset_tabella.Tables.Contains("MemoryMap") Then
                    ' NewKernel is True when any MemoryMap row has ToDeviceVia equal to
                    ' VIAEnum.NewKernel. Str puts a leading space before a non-negative number, as
                    ' in "ToDeviceVia= 5", which the Select filter still parses.
                    datarow_Devices("NewKernel") = dataset_tabella.Tables("MemoryMap").Select("ToDeviceVia=" & Str(VIAEnum.NewKernel)).Length > 0
                Else
                    datarow_Devices("NewKernel") = False
                End If

            ' The cast to Byte throws for a value above 255, which goes to the Catch. A missing
            ' column or table gives 0.
            If dataset_tabella.Tables.Contains("TabCan") Then
                If dataset_tabella.Tables("TabCan").Columns.Contains("ProtocolVersion") Then
                    datarow_Devices("ProtocolVersion") = CType(dataset_tabella.Tables("TabCan").Rows(0)("ProtocolVersion"), Byte)
                Else
                    datarow_Devices("ProtocolVersion") = 0
                End If
            ElseIf dataset_tabella.Tables.Contains("TabCan") Then
                If dataset_tabella.Tables("TabCan").Columns.Contains("ProtocolVersion") Then
                    datarow_Devices("ProtocolVersion") = CType(dataset_tabella.Tables("TabCan").Rows(0)("ProtocolVersion"), Byte)
                Else
                    datarow_Devices("ProtocolVersion") = 0
                End If
            Else
                datarow_Devices("ProtocolVersion") = 0
            End If

            ' SingleECU is always set to True here.
            datarow_Devices("SingleECU") = CType(1, Boolean)

            ' The Main array starts empty and is passed as is, while the Setup and Learn arrays
            ' below are first filled from MemoryMap. MainCalibrationsCount is the Length of this
            ' array after the call, and the IsNothing check maps Nothing to 0.
            Dim datarowcalibrazioni_main(-1) As DataRow
            Dim calibTypeCountMainSW As New CalibrationTypeCount

            ' When MemoryMap is absent, the table indexer returns Nothing, and that is what this
            ' call receives. Main passes an empty extension; Setup passes ".ECF".Trim("."c), which
            ' is "ECF", and Learn passes "LRN".
            RicavaInsiemi_download_upload_editable_exportable(dataset_tabella.Tables("MemoryMap"), CType(LorneNex.SoftwareCategory.Main, LorneNex.SoftwareCategory), String.Empty, datarowcalibrazioni_main, calibTypeCountMainSW)

            ' Descriptor counts are the numbers of CalibrationTypes rows whose Category equals
            ' each SoftwareCategory value. The Custom count is written only when Devices has that
            ' column.
            If dataset_tabella.Tables.Contains("CalibrationTypes") Then
                datarow_Devices("MainCalibrationDescriptorsCount") = dataset_tabella.Tables("CalibrationTypes").Select("Category=" & Str(LorneNex.SoftwareCategory.Main)).Length
                datarow_Devices("SetupCalibrationDescriptorsCount") = dataset_tabella.Tables("CalibrationTypes").Select("Category=" & Str(LorneNex.SoftwareCategory.Setup)).Length
                datarow_Devices("LearnCalibrationDescriptorsCount") = dataset_tabella.Tables("CalibrationTypes").Select("Category=" & Str(LorneNex.SoftwareCategory.Learn)).Length
                If dataset_tabelle.Tables("Devices").Columns.Contains("CustomCalibrationDescriptorsCount") Then
                    datarow_Devices("CustomCalibrationDescriptorsCount") = dataset_tabella.Tables("CalibrationTypes").Select("Category=" & Str(LorneNex.SoftwareCategory.Custom)).Length
                End If

            Else
                datarow_Devices("MainCalibrationDescriptorsCount") = 0
                datarow_Devices("SetupCalibrationDescriptorsCount") = 0
                datarow_Devices("LearnCalibrationDescriptorsCount") = 0
                If dataset_tabelle.Tables("Devices").Columns.Contains("CustomCalibrationDescriptorsCount") Then
                    datarow_Devices("CustomCalibrationDescriptorsCount") = 0
                End If
            End If
            If Not IsNothing(datarowcalibrazioni_main) Then
                datarow_Devices("MainCalibrationsCount") = datarowcalibrazioni_main.Length
            Else
                datarow_Devices("MainCalibrationsCount") = 0
            End If


            datarow_Devices("UploadableMainCalibrationCount") = CType(calibTypeCountMainSW.UploadableCalibrationCount, Integer)
            datarow_Devices("DownloadableMainCalibrationCount") = CType(calibTypeCountMainSW.DownloadableCalibrationCount, Integer)
            datarow_Devices("EditableMainCalibrationCount") = CType(calibTypeCountMainSW.EditableCalibrationCount, Integer)
            datarow_Devices("S19HEXExportableMainCalibrationCount") = CType(calibTypeCountMainSW.ExportableCalibrationCount, Integer)


            ' Setup rows are MemoryMap rows whose CalibrationType equals the Setup category value,
            ' sorted by Counter. Without MemoryMap the count stays 0 from the empty array.
            Dim datarowcalibrazioni_setup(-1) As DataRow
            If dataset_tabella.Tables.Contains("MemoryMap") Then
                datarowcalibrazioni_setup = dataset_tabella.Tables("MemoryMap").Select("CalibrationType=" & Str(LorneNex.SoftwareCategory.Setup), "Counter ASC")
            End If
            datarow_Devices("SetupCalibrationsCount") = datarowcalibrazioni_setup.Length

            Dim calibTypeCountSetupSW As New CalibrationTypeCount
            RicavaInsiemi_download_upload_editable_exportable(dataset_tabella.Tables("MemoryMap"), CType(LorneNex.SoftwareCategory.Setup, LorneNex.SoftwareCategory), ".ECF".Trim("."c), datarowcalibrazioni_setup, calibTypeCountSetupSW)


            datarow_Devices("UploadableSetupCalibrationCount") = CType(calibTypeCountSetupSW.UploadableCalibrationCount, Integer)
            datarow_Devices("DownloadableSetupCalibrationCount") = CType(calibTypeCountSetupSW.DownloadableCalibrationCount, Integer)
            datarow_Devices("EditableSetupCalibrationCount") = CType(calibTypeCountSetupSW.EditableCalibrationCount, Integer)
            datarow_Devices("S19HEXExportableSetupCalibrationCount") = CType(calibTypeCountSetupSW.ExportableCalibrationCount, Integer)


            ' Learn rows are selected and counted in the same way as Setup, using the Learn
            ' category value.
            Dim datarowcalibrazioni_learn(-1) As DataRow
            If dataset_tabella.Tables.Contains("MemoryMap") Then
                datarowcalibrazioni_learn = dataset_tabella.Tables("MemoryMap").Select("CalibrationType=" & Str(LorneNex.SoftwareCategory.Learn), "Counter ASC")
            End If
            datarow_Devices("LearnCalibrationsCount") = datarowcalibrazioni_learn.Length

            Dim calibTypeCountLearnSw As New CalibrationTypeCount
            RicavaInsiemi_download_upload_editable_exportable(dataset_tabella.Tables("MemoryMap"), CType(LorneNex.SoftwareCategory.Learn, LorneNex.SoftwareCategory), ".LRN".Trim("."c), datarowcalibrazioni_learn, calibTypeCountLearnSw)
            datarow_Devices("UploadableLearnCalibrationCount") = CType(calibTypeCountLearnSw.UploadableCalibrationCount, Integer)
            datarow_Devices("DownloadableLearnCalibrationCount") = CType(calibTypeCountLearnSw.DownloadableCalibrationCount, Integer)
            datarow_Devices("EditableLearnCalibrationCount") = CType(calibTypeCountLearnSw.EditableCalibrationCount, Integer)
            datarow_Devices("S19HEXExportableLearnCalibrationCount") = CType(calibTypeCountLearnSw.ExportableCalibrationCount, Integer)


            ' Without the CustomCalibrationsCount column in Devices, this whole block is skipped,
            ' so none of the custom count fields are written.
            If dataset_tabelle.Tables("Devices").Columns.Contains("CustomCalibrationsCount") Then

                    Dim datarowcalibrazioni_custom(-1) As DataRow
                    If dataset_tabella.Tables.Contains("MemoryMap") Then
                        datarowcalibrazioni_custom = dataset_tabella.Tables("MemoryMap").Select("CalibrationType=" & Str(LorneNex.SoftwareCategory.Custom), "Counter ASC")
                    End If
                    datarow_Devices("CustomCalibrationsCount") = datarowcalibrazioni_custom.Length

                    Dim calibTypeCountCustomSw As New CalibrationTypeCount
                    RicavaInsiemi_download_upload_editable_exportable(dataset_tabella.Tables("MemoryMap"), CType(LorneNex.SoftwareCategory.Custom, LorneNex.SoftwareCategory), String.Empty, datarowcalibrazioni_custom, calibTypeCountCustomSw)
                    datarow_Devices("UploadableCustomCalibrationCount") = CType(calibTypeCountCustomSw.UploadableCalibrationCount, Integer)
                    datarow_Devices("DownloadableCustomCalibrationCount") = CType(calibTypeCountCustomSw.DownloadableCalibrationCount, Integer)
                    datarow_Devices("EditableCustomCalibrationCount") = CType(calibTypeCountCustomSw.EditableCalibrationCount, Integer)
                    datarow_Devices("S19HEXExportableCustomCalibrationCount") = CType(calibTypeCountCustomSw.ExportableCalibrationCount, Integer)

                End If


                ' MapMerge depends only on the first Main calibration row, so the order of that
                ' array decides the result. TogetherWith values on the other rows are not checked.
                datarow_Devices("MapMerge") = CType(0, Boolean)
            If Not IsNothing(datarowcalibrazioni_main) Then
                If datarowcalibrazioni_main.Length > 0 Then
                    If StringaNonNull(datarowcalibrazioni_main(0), "TogetherWith") <> "" Then
                        datarow_Devices("MapMerge") = CType(1, Boolean)
                    End If
                End If
            End If

            ' Binaries are the MemoryMap rows with CalibrationType 0.
            Dim datarowbinari(-1) As DataRow
            If dataset_tabella.Tables.Contains("MemoryMap") Then
                datarowbinari = dataset_tabella.Tables("MemoryMap").Select("(CalibrationType=0)")
            End If

            datarow_Devices("BinariesCount") = datarowbinari.Length

            Dim S19HEXExportableBinaryCount As Integer = 0

            Dim datarowbin As DataRow

            ' A binary counts as S19/HEX exportable only when all three SRecord columns exist and
            ' none of them is empty. For example, three binaries where one has an empty
            ' SRecordFill give 2. And evaluates all three casts, so a DBNull in any of them goes
            ' to the Catch.
            For Each datarowbin In datarowbinari
                If datarowbin.Table.Columns.Contains("SRecordStartAddress") And
                datarowbin.Table.Columns.Contains("SRecordMaxSize") And
                datarowbin.Table.Columns.Contains("SRecordFill") Then
                        If CType(datarowbin("SRecordStartAddress"), String) <> "" And
                    CType(datarowbin("SRecordMaxSize"), String) <> "" And
                    CType(datarowbin("SRecordFill"), String) <> "" Then S19HEXExportableBinaryCount += 1
                End If
            Next datarowbin

                datarow_Devices("S19HEXExportableBinaryCount") = S19HEXExportableBinaryCount

                Dim PotentiometerEnable As Boolean = False

                ' AsapEnable is written only when Channels exists, and becomes True when the table
                ' has an ASAPName column.
                If dataset_tabella.Tables.Contains("Channels") Then
                    datarow_Devices("AsapEnable") = dataset_tabella.Tables("Channels").Columns.Contains("ASAPName")
                    ' The first channel with an odd Type enables the potentiometer and ends the
                    ' loop. Type 3 gives 3 Mod 2 = 1, while Type 2 does not match; a negative odd
                    ' Type gives -1 in VB and does not match either.
                    For countChannel As Integer = 1 To dataset_tabella.Tables("Channels").Rows.Count
                        If CType(dataset_tabella.Tables("Channels").Rows(countChannel - 1)("Type"), Integer) Mod 2 = 1 Then
                            PotentiometerEnable = True
                            Exit For
                        End If
                    Next countChannel
                Else
                    PotentiometerEnable = False
                End If

                datarow_Devices("PotentiometerEnable") = PotentiometerEnable

                ' Cleared first so repeated fills do not accumulate. Each NewKernel row ID is then
                ' appended with a leading ";", so IDs 7 and 9 give ";7;9".
                datarow_Devices("NewKernelExtensions") = ""

                If dataset_tabella.Tables.Contains("MemoryMap") Then
                    Dim searchedRows() As DataRow = dataset_tabella.Tables("MemoryMap").Select("ToDeviceVia=" & Str(VIAEnum.NewKernel))

                    For Each foundRow As DataRow In searchedRows
                        datarow_Devices("NewKernelExtensions") = CType(datarow_Devices("NewKernelExtensions"), String) & ";" & CType(foundRow("ID"), String)
                    Next foundRow
                End If

                ' The ELF name is compared case-insensitively through UCase and stored upper-case.
                ' Only when it differs from the row's current value is Description replaced by
                ' ELFIDStringValue. A DBNull in the row's current ELF name goes to the Catch.
                If dataset_tabella.Tables.Contains("ELFData") Then
                    If CType(dataset_tabella.Tables("ELFData").Rows(0)(ElfEstNameIndevices), String) <> "" Then

                        If UCase(CType(datarow_Devices(ElfEstNameIndevices), String)) <> UCase(CType(dataset_tabella.Tables("ELFData").Rows(0)(ElfEstNameIndevices), String)) Then
                            datarow_Devices(ElfEstNameIndevices) = UCase(CType(dataset_tabella.Tables("ELFData").Rows(0)(ElfEstNameIndevices), String))
                            datarow_Devices("Description") = CType(dataset_tabella.Tables("ELFData").Rows(0)("ELFIDStringValue"), String)
                        End If

                    End If
                End If

                ' When Microchip exists, MC_LSBMSB is required, while MC_ForceTSAddressToMSBLSB is
                ' optional and defaults to False.
                If dataset_tabella.Tables.Contains("Microchip") Then
                    datarow_Devices("MC_LSBMSB") = CType(dataset_tabella.Tables("Microchip").Rows(0)("MC_LSBMSB"), Boolean)
                    If dataset_tabella.Tables("Microchip").Columns.Contains("MC_ForceTSAddressToMSBLSB") Then
                        datarow_Devices("MC_ForceTSAddressToMSBLSB") = CType(dataset_tabella.Tables("Microchip").Rows(0)("MC_ForceTSAddressToMSBLSB"), Boolean)
                    Else
                        datarow_Devices("MC_ForceTSAddressToMSBLSB") = CType(0, Boolean)
                    End If
                Else
                    datarow_Devices("MC_LSBMSB") = CType(0, Boolean)
                    datarow_Devices("MC_ForceTSAddressToMSBLSB") = CType(0, Boolean)
                End If
                ' Both validation flags come from the first ValidationResult row and default to
                ' False when the table is absent.
                If dataset_tabella.Tables.Contains("ValidationResult") Then
                    datarow_Devices("FullyValidated") = CType(dataset_tabella.Tables("ValidationResult").Rows(0)("OverallValidationResult"), Boolean)
                Else
                    datarow_Devices("FullyValidated") = CType(0, Boolean)
                End If

                If dataset_tabella.Tables.Contains("ValidationResult") Then
                    datarow_Devices("DescriptorsAreValidated") = CType(dataset_tabella.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult"), Boolean)
                Else
                    datarow_Devices("DescriptorsAreValidated") = CType(0, Boolean)
                End If

            Catch ex As Exception
				' The exception is only printed. The error log entry, which names the device path
				' for deviceIndex, is written only when generateexceptions is True.
				SuperDebugPrint("catch: " & ex.Message)
				If generateexceptions Then InstantErrorLog("XML with incomplete information:" & GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(deviceIndex), True)
            End Try



		' Only the local reference is cleared; the row and its values stay in the Devices table.
		datarow_Devices = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' The If has no body, so nothing is released. Each call only sets the disposed flag.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
        End If
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Runs the shared Dispose(True) path and then suppresses finalization for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "Calibrazioni"

#Region "metodo di filtro sets di calibrazioni"

    ''' <summary>
    ''' Keeps the rows whose parameterFieldName column converts to True, in input order. A row whose
    ''' column is missing or holds a value Convert.ToBoolean cannot handle, such as DBNull, is
    ''' skipped without notice. For example, the values True, False, 1 and DBNull keep the first and
    ''' third rows. The loop is outside the Try, so a Nothing array is thrown to the caller.
    ''' </summary>
    Public Function FilterCalibrationListBasedOnParameter(ByVal parameterFieldName As String, ByVal RigheCalibrazioni_totali() As DataRow) As DataRow()
        Dim datarows_result As New List(Of DataRow)

        For Each datarow_Calibration As DataRow In RigheCalibrazioni_totali
            Try
                If Convert.ToBoolean(datarow_Calibration.Item(parameterFieldName)) Then 'interrogo il campo/parametro passato per parametro, per vedere se l'insieme totale va considerato
                    datarows_result.Add(datarow_Calibration)
                End If
            Catch ex As Exception

            End Try
        Next

        ' Returns a new array, which is empty when no row matches.
        Return datarows_result.ToArray()

    End Function

#End Region

#End Region


End Class
End Namespace
