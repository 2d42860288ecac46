' Classifies the calibration rows of a memory map for one software category and extension by
' whether they can be uploaded, downloaded, edited and exported. The selected rows are copied into
' a clone of their source table, four Boolean flag columns are added there, and the caller
' receives the copies in place of the selection, so the source rows are left unchanged. Each row's
' flags come from its ToDeviceVia value, its address and size cells, and tables in the same
' DataSet. The optional CalibrationCount receives one tally per flag.
Imports LandaVik

Namespace ECTDbClassLibrary
Partial Public Class JalvaNo
    Implements IDisposable

#Region "Devices functions - Upload/Download/Edit"
    ''' <summary>
    ''' On return, RigheCalibrazioni_totali holds the flagged copies. When SelectCalibrationRows
    ''' yields Nothing or no rows, the method returns that result with any counts at zero.
    ''' </summary>
    Public Sub RicavaInsiemi_download_upload_editable_exportable(ByVal memoryMapTable As DataTable, ByVal Categoria As LorneNex.SoftwareCategory, ByVal CalibrationExtensionWithoutStartingDot As String, ByRef RigheCalibrazioni_totali() As DataRow, Optional ByRef CalibrationCount As CalibrationTypeCount = Nothing)

        Dim ppFileRow As DataRow
        Dim viaDispositivo As Byte
        Dim E As Boolean
        Dim RigheCalibrazioni_Insieme_F As DataTable
        Dim UploadableColumn, DownLoadableColumn, EditableColumn, ExportableColumn As DataColumn

        ' The normalised value, not the caller's text, is what SelectCalibrationRows receives as
        ' its extension filter.
        CalibrationExtensionWithoutStartingDot = StringaNonNull(CalibrationExtensionWithoutStartingDot)
        CalibrationExtensionWithoutStartingDot = FileModule.RemoveStartingDotToExtensionIfPresentAndConvertToUpperCase(CalibrationExtensionWithoutStartingDot)

        ' Counts are zeroed first so they describe only this call's rows. Each later increment
        ' sits beside the matching flag assignment, so each count equals the number of rows with
        ' that flag True.
        If (Not IsNothing(CalibrationCount)) Then
            CalibrationCount.UploadableCalibrationCount = 0
            CalibrationCount.DownloadableCalibrationCount = 0
            CalibrationCount.EditableCalibrationCount = 0
            CalibrationCount.ExportableCalibrationCount = 0
        End If

        RigheCalibrazioni_totali = ZenbeDor.SelectCalibrationRows(memoryMapTable, Categoria, CalibrationExtensionWithoutStartingDot, "Counter ASC") 'Calibration.Counter 

        If (IsNothing(RigheCalibrazioni_totali)) Then Exit Sub

        If (RigheCalibrazioni_totali.Length = 0) Then Exit Sub

        RigheCalibrazioni_Insieme_F = New Data.DataTable

        ' Clone copies the schema only, and ImportRow then copies each selected row, so the flag
        ' columns and the values written later never reach the source table.
        RigheCalibrazioni_Insieme_F = RigheCalibrazioni_totali(0).Table.Clone

        For Each ppFileRow In RigheCalibrazioni_totali
            RigheCalibrazioni_Insieme_F.ImportRow(ppFileRow)
        Next

        If Not (RigheCalibrazioni_Insieme_F.Columns.Contains("DownloadableCalibration")) Then
            DownLoadableColumn = New DataColumn("DownloadableCalibration", GetType(Boolean))
            DownLoadableColumn.DefaultValue = False
            RigheCalibrazioni_Insieme_F.Columns.Add(DownLoadableColumn)
        End If

        If Not (RigheCalibrazioni_Insieme_F.Columns.Contains("UploadableCalibration")) Then
            UploadableColumn = New DataColumn("UploadableCalibration", GetType(Boolean))
            UploadableColumn.DefaultValue = False
            RigheCalibrazioni_Insieme_F.Columns.Add(UploadableColumn)
        End If

        If Not (RigheCalibrazioni_Insieme_F.Columns.Contains("EditableCalibration")) Then
            EditableColumn = New DataColumn("EditableCalibration", GetType(Boolean))
            EditableColumn.DefaultValue = False
            RigheCalibrazioni_Insieme_F.Columns.Add(EditableColumn)
        End If

        If Not (RigheCalibrazioni_Insieme_F.Columns.Contains("ExportableCalibration")) Then
            ExportableColumn = New DataColumn("ExportableCalibration", GetType(Boolean))
            ExportableColumn.DefaultValue = False
            RigheCalibrazioni_Insieme_F.Columns.Add(ExportableColumn)
        End If

        ' From here the caller's array points at the copies, which carry the flag columns.
        RigheCalibrazioni_totali = RigheCalibrazioni_Insieme_F.Rows.Cast(Of DataRow).ToArray

        Dim riga As DataRow

        For Each riga In RigheCalibrazioni_totali
            ' Resetting all four flags matters when the source table already had these columns,
            ' because ImportRow carries their old values.
            riga("UploadableCalibration") = False
            riga("DownloadableCalibration") = False
            riga("EditableCalibration") = False
            riga("ExportableCalibration") = False

            ' ToDeviceVia decides uploadability. L5_flash and ServicesFromAppProcess always
            ' qualify, ApplicationFromAppProcess qualifies only when the DataSet has
            ' PrgProgrammerHeader, and l5_fram qualifies only with the addresses tested below.
            ' Bootloader or any other value never qualifies.
            viaDispositivo = Convert.ToByte(riga("ToDeviceVia"))

            Select Case viaDispositivo
                Case LorneNex.ToDeviceVia.L5_flash ' CBoot     
                    If Not (IsNothing(CalibrationCount)) Then CalibrationCount.UploadableCalibrationCount += 1
                    riga("UploadableCalibration") = True
                Case LorneNex.ToDeviceVia.ApplicationFromAppProcess ' ImageUpdate 
                    If (memoryMapTable.DataSet.Tables.Contains("PrgProgrammerHeader")) Then
                        If Not (IsNothing(CalibrationCount)) Then CalibrationCount.UploadableCalibrationCount += 1
                        riga("UploadableCalibration") = True
                    End If
                Case LorneNex.ToDeviceVia.ServicesFromAppProcess ' Parameters
                    If Not (IsNothing(CalibrationCount)) Then CalibrationCount.UploadableCalibrationCount += 1
                    riga("UploadableCalibration") = True
                Case LorneNex.ToDeviceVia.l5_fram ' Memory
                    ' When the PermanentWrite address columns are present they take the place of
                    ' the plain ones. Either way, a non-empty start address plus a non-empty stop
                    ' address or size is required.
                    If (riga.Table.Columns.Contains("XA_AMMStartAddress_PermanentWrite")) Then
                        If ((CStr(riga("XA_AMMStartAddress_PermanentWrite")) <> "") And ((CStr(riga("XA_AMMStopAddress_PermanentWrite")) <> "") Or (CStr(riga("XAV_SizeValue_PermanentWrite")) <> ""))) Then
                            If Not (IsNothing(CalibrationCount)) Then CalibrationCount.UploadableCalibrationCount += 1
                            riga("UploadableCalibration") = True
                        End If
                    Else
                        If ((CStr(riga("XA_AMMStartAddress")) <> "") And ((CStr(riga("XA_AMMStopAddress")) <> "") Or (CStr(riga("XAV_SizeValue")) <> ""))) Then
                            If Not (IsNothing(CalibrationCount)) Then CalibrationCount.UploadableCalibrationCount += 1
                            riga("UploadableCalibration") = True
                        End If
                    End If
                Case LorneNex.ToDeviceVia.Bootloader ' ApplicationFromBootProcess
            End Select

            ' Download needs ReadableByApplication to be True, which defaults to True when the
            ' column is missing. It also needs a plain start address plus a stop address or size,
            ' whatever the via value is.
            E = True

            If riga.Table.Columns.Contains("ReadableByApplication") Then
                E = CBool(riga("ReadableByApplication"))
            End If

            If (E AndAlso (((CStr(riga("XA_AMMStartAddress")) <> "")) And ((CStr(riga("XA_AMMStopAddress")) <> "") Or (CStr(riga("XAV_SizeValue")) <> "")))) Then
                If Not (IsNothing(CalibrationCount)) Then CalibrationCount.DownloadableCalibrationCount += 1
                riga("DownloadableCalibration") = True
            End If

            If (CBool(riga("Editable"))) Then
                If (memoryMapTable.DataSet.Tables.Contains("CalibrationTypes")) Then
                    ' Str puts a leading space before a non-negative number, so Trim turns
                    ' category 3 into the filter "Category=3". Any matching CalibrationTypes row
                    ' lets an Editable row be flagged editable.
                    If (memoryMapTable.DataSet.Tables("CalibrationTypes").Select("Category=" & Trim(Str(Categoria))).Length > 0) Then
                        If Not (IsNothing(CalibrationCount)) Then CalibrationCount.EditableCalibrationCount += 1
                        riga("EditableCalibration") = True
                    End If
                End If
            End If

            ' Export needs all three SRecord columns to be present and all three cells to be
            ' non-empty.
            If (riga.Table.Columns.Contains("SRecordStartAddress") And riga.Table.Columns.Contains("SRecordMaxSize") And riga.Table.Columns.Contains("SRecordFill")) Then
                If (CStr(riga("SRecordStartAddress")) <> "" And CStr(riga("SRecordMaxSize")) <> "" And CStr(riga("SRecordFill")) <> "") Then
                    If Not (IsNothing(CalibrationCount)) Then CalibrationCount.ExportableCalibrationCount += 1
                    riga("ExportableCalibration") = True
                End If
            End If
        Next
    End Sub
#End Region

End Class
End Namespace
