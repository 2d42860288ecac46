' Brings a device's DataSet up to the current schema. It adds missing columns to the MemoryMap
' table, seeds them for existing rows, rewrites some stored values that fail validation, and
' widens two TabDiagReset columns that are still Int16. Both functions work on
' _device.DeviceDataSet. Every change they make sets _device.ModificaInizialeStruttura and appends
' a line naming the change to _device.ModificaInizialeStruttura_string, so a caller can see what
' was altered. Each function returns True when it changed anything, and most steps first test for
' a missing column or an Int16 type, so they do nothing on a dataset already upgraded.
Imports GallaNor
Imports IxneLor
Imports AlreTec.XMLECTN
Imports AlreTec.ECTNColD
Imports AlreTec.XMLECT
Imports AlreTec
Imports LandaVik.StringModule
Imports LandaVik
Imports GallaNor.CommonModuleAC
Imports IxneLor.CommonModuleAC
Imports ECTDbClassLibrary

Namespace ECTDbClassLibrary
Partial Public Class ReadVersionAndCheckDevice

	''' <summary>
	''' Nothing happens unless a MemoryMap table exists. The steps run in a fixed order, because
	''' several later steps copy or read columns that earlier steps may have just created in the
	''' same call, such as ByteUpdateDelay and XAV_PageSizeValue.
	''' </summary>
	Private Function UpgradeMemoryMapSchema() As Boolean
		Dim retval As Boolean

		retval = False
		'************************MemoryMap

		If _device.DeviceDataSet.Tables.Contains("MemoryMap") Then
			' Each missing column is built by AggiungiCampo from a name, a TipoCampo and a value,
			' and then added. The three _device assignments after each Add record the change;
			' every block repeats them.
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("Binary_Format") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("Binary_Format", TipoCampo.Booleano, False))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field Binary_Format"
			End If
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("ExtApp_FileName") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("ExtApp_FileName", TipoCampo.Stringa, ""))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field ExtApp_FileName"
			End If
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("ExtApp_Parameters") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("ExtApp_Parameters", TipoCampo.Stringa, ""))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field ExtApp_Parameters"
			End If
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("ExtApp_PositiveResults") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("ExtApp_PositiveResults", TipoCampo.Stringa, "0"))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field ExtApp_PositiveResults"
			End If
			' lInserito is True only when ReadableByApplication is created in this call. The loop
			' below therefore seeds it just once, and values set later are not overwritten on the
			' next upgrade.
			Dim lInserito As Boolean = False
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("ReadableByApplication") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("ReadableByApplication", TipoCampo.Booleano, False))
				lInserito = True
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field ReadableByApplication"
			End If

			' This pass over every row does two things. It turns on ReadableByApplication for
			' calibrated rows (CalibrationType > 0) when that column is new. It also forces
			' ToDeviceVia for rows with CalibrationType 1 and a non-blank TogetherWith.
			For Each r As DataRow In _device.DeviceDataSet.Tables("MemoryMap").Rows
				Dim tod As Integer
				Dim tog As String
				Dim cty As Integer
				tod = r("ToDeviceVia")
				tog = r("TogetherWith")
				cty = r("CalibrationType")
				If lInserito Then
					If cty > 0 Then
						r("ReadableByApplication") = True
					End If

				End If
				' Example: a row with CalibrationType 1, TogetherWith "X" and some other
				' ToDeviceVia is rewritten. The same row with TogetherWith "  " is left alone,
				' because Trim makes it empty.
				If cty = 1 And Trim(tog) <> "" Then
					'verifica per evitare crash al reinserimento dei valori calibrabili
					If CInt(r("ToDeviceVia")) <> LorneNex.ToDeviceVia.ServicesFromAppProcess Then
						' The enum value is stored as a Byte. retval and the log line change only
						' when the stored value differed, so rows that already hold
						' ServicesFromAppProcess add no log entry.
						r("ToDeviceVia") = CByte(LorneNex.ToDeviceVia.ServicesFromAppProcess)
						retval = True
						_device.ModificaInizialeStruttura = True
						_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap  ToDeviceVia"
					End If
				End If
			Next

			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("TInjValueSize") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("TInjValueSize", TipoCampo.Intero, 1))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field TInjValueSize"
			End If

			' This block runs only if at least one of the three SRecord columns is missing.
			' Columns that already exist are kept, and the backfill below fills only the blank
			' fields.
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("SRecordStartAddress") _
			   Or Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("SRecordMaxSize") _
			   Or Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("SRecordFill") Then

				If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("SRecordStartAddress") Then
					_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("SRecordStartAddress", TipoCampo.Stringa, ""))
					retval = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field SRecordStartAddress"
				End If
				If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("SRecordMaxSize") Then
					_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("SRecordMaxSize", TipoCampo.Stringa, ""))
					retval = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field SRecordMaxSize"
				End If
				If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("SRecordFill") Then
					_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("SRecordFill", TipoCampo.Stringa, ""))
					retval = True
					_device.ModificaInizialeStruttura = True
					_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field SRecordFill"
				End If

				' For each row with a nonzero CalibrationType, the CalibrationTypes table is
				' searched for the row whose Category equals it. Example: a MemoryMap row with
				' CalibrationType 3 and empty SRecord fields takes Address and Size from the
				' Category 3 row, and SRecordFill becomes "0xFF". Rows with CalibrationType 0, or
				' with no matching Category, stay blank.
				For Each r As DataRow In _device.DeviceDataSet.Tables("MemoryMap").Rows
					Dim cty As Integer
					Dim rowtable As DataRow
					cty = r("CalibrationType")
					If cty <> 0 Then
						For Each rowtable In _device.DeviceDataSet.Tables("CalibrationTypes").Rows
							If CInt(rowtable("Category")) = CInt(r("CalibrationType")) Then
								If StringaNonNull(r, "SRecordStartAddress") = "" Then
									r("SRecordStartAddress") = rowtable("Address")
								End If
								If StringaNonNull(r, "SRecordMaxSize") = "" Then
									r("SRecordMaxSize") = rowtable("Size")
								End If
								If StringaNonNull(r, "SRecordFill") = "" Then
									r("SRecordFill") = "0xFF"
								End If
								' The first Category match wins. Any later CalibrationTypes rows
								' with the same Category are never consulted.
								Exit For
							End If
						Next
					End If
				Next
			End If

			' New column for all rows. Calibrated rows (CalibrationType > 0) then get 15, and the
			' others keep the value given to AggiungiCampo.
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("ByteUpdateDelay") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("ByteUpdateDelay", TipoCampo.Intero, 0))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field ByteUpdateDelay"
				Dim ldr() As DataRow
				Dim xr As Integer
				ldr = _device.DeviceDataSet.Tables("MemoryMap").Select("CalibrationType > 0")
				For xr = 0 To ldr.Length - 1
					ldr(xr)("ByteUpdateDelay") = 15
				Next
			End If

			' This must follow the ByteUpdateDelay step. When both columns are missing, calibrated
			' rows get the 15 just written above. Non-calibrated rows keep the value given to
			' AggiungiCampo.
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("ByteUpdateDelay_PermanentWrite") Then
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("ByteUpdateDelay_PermanentWrite", TipoCampo.Intero, 0))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field ByteUpdateDelay_PermanentWrite"
				Dim ldr() As DataRow
				Dim xr As Integer
				Dim lr As DataRow
				ldr = _device.DeviceDataSet.Tables("MemoryMap").Select("CalibrationType > 0")
				For xr = 0 To ldr.Length - 1
					lr = ldr(xr)
					lr("ByteUpdateDelay_PermanentWrite") = lr("ByteUpdateDelay")
				Next
			End If


			' Unlike the delay columns, this and the next two PermanentWrite columns are copied
			' from their source column for every row, whatever the CalibrationType.
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("XA_AMMStartAddress_PermanentWrite") Then
				Dim lr As DataRow
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("XA_AMMStartAddress_PermanentWrite", TipoCampo.Stringa, ""))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field XA_AMMStartAddress_PermanentWrite"
				For Each lr In _device.DeviceDataSet.Tables("MemoryMap").Rows
					lr("XA_AMMStartAddress_PermanentWrite") = lr("XA_AMMStartAddress")
				Next
			End If

			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("XA_AMMStopAddress_PermanentWrite") Then
				Dim lr As DataRow
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("XA_AMMStopAddress_PermanentWrite", TipoCampo.Stringa, ""))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field XA_AMMStopAddress_PermanentWrite"
				For Each lr In _device.DeviceDataSet.Tables("MemoryMap").Rows
					lr("XA_AMMStopAddress_PermanentWrite") = lr("XA_AMMStopAddress")
				Next
			End If

			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("XAV_SizeValue_PermanentWrite") Then
				Dim lr As DataRow
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("XAV_SizeValue_PermanentWrite", TipoCampo.Stringa, ""))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field XAV_SizeValue_PermanentWrite"
				For Each lr In _device.DeviceDataSet.Tables("MemoryMap").Rows
					lr("XAV_SizeValue_PermanentWrite") = lr("XAV_SizeValue")
				Next
			End If

			' This validation runs on every call, not only when a column is added. A non-empty
			' XAV_PageSizeValue is passed to _device.IndirizzoLegale with a fixed set of flags,
			' and any value it rejects is replaced.
			For Each rm As DataRow In _device.DeviceDataSet.Tables("MemoryMap").Rows
				If Not (rm("XAV_PageSizeValue") Is Nothing) Then
					Dim val As String
					Dim err As String = ""
					val = rm("XAV_PageSizeValue")
					If val <> "" Then
						If Not _device.IndirizzoLegale(val, False, False, True, False, False, err) Then
							' The rejected value is overwritten with the literal "e(4)" and the
							' change is logged.
							rm("XAV_PageSizeValue") = "e(4)"
							retval = True
							_device.ModificaInizialeStruttura = True
							_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap value of XAV_PageSizeValue"
						End If
					End If
				End If
			Next

			' This comes after the validation loop, so a newly created
			' XAV_PageSizeValue_PermanentWrite copies values that were already corrected.
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("XAV_PageSizeValue_PermanentWrite") Then
				Dim ldr As DataRow
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("XAV_PageSizeValue_PermanentWrite", TipoCampo.Stringa, ""))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field XAV_PageSizeValue_PermanentWrite"
				For Each ldr In _device.DeviceDataSet.Tables("MemoryMap").Rows
					ldr("XAV_PageSizeValue_PermanentWrite") = ldr("XAV_PageSizeValue")
				Next
			End If
			' The same check is applied to the PermanentWrite column. This matters when the column
			' existed before this call and holds values that were never validated.
			For Each rm As DataRow In _device.DeviceDataSet.Tables("MemoryMap").Rows
				If Not (rm("XAV_PageSizeValue_PermanentWrite") Is Nothing) Then
					Dim val As String
					Dim err As String = ""
					val = rm("XAV_PageSizeValue_PermanentWrite")
					If val <> "" Then
						If Not _device.IndirizzoLegale(val, False, False, True, False, False, err) Then
							rm("XAV_PageSizeValue_PermanentWrite") = "e(4)"
							retval = True
							_device.ModificaInizialeStruttura = True
							_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap value of XAV_PageSizeValue_PermanentWrite"
						End If
					End If
				End If
			Next

			' The column is added with False, and then every existing row is set to False
			' explicitly.
			If Not _device.DeviceDataSet.Tables("MemoryMap").Columns.Contains("ReadOnly") Then
				Dim ldr As DataRow
				_device.DeviceDataSet.Tables("MemoryMap").Columns.Add(AggiungiCampo("ReadOnly", TipoCampo.Booleano, False))
				retval = True
				_device.ModificaInizialeStruttura = True
				_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "MemoryMap add field ReadOnly"
				For Each ldr In _device.DeviceDataSet.Tables("MemoryMap").Rows
					ldr("ReadOnly") = False
				Next
			End If

		End If
		' True if any column was added or any stored value was rewritten. False otherwise,
		' including when there is no MemoryMap table.
		Return retval

	End Function

	''' <summary>
	''' Converts RequestValue and ResponseValue in TabDiagReset from Int16 to the type AggiungiCampo
	''' builds for TipoCampo.Intero. The stored values are kept.
	''' </summary>
	Private Function UpgradeTabDiagResetColumns() As Boolean
		Dim retval As Boolean
		Dim Myv, Myv2 As Int32

		retval = False

		If _device.DeviceDataSet.Tables.Contains("TabDiagReset") Then
			If _device.DeviceDataSet.Tables("TabDiagReset").Columns.Contains("RequestValue") Then
				' Columns are matched by the type name "Int16". Once converted they no longer
				' match, so repeated calls leave them alone. An Int16 column in a table with no
				' rows is not converted.
				If _device.DeviceDataSet.Tables("TabDiagReset").Columns("RequestValue").DataType.Name.Equals("Int16") Then
					If _device.DeviceDataSet.Tables("TabDiagReset").Rows.Count > 0 Then
						' The values have to be read before Remove, because removing the column
						' discards its data. Every row's value is saved and restored.
						Myv = _device.DeviceDataSet.Tables("TabDiagReset").Rows(0)("RequestValue")
						' vals has one slot per row, but row 0's value is held in Myv, so vals(0)
						' is never filled. Example: with 3 rows, vals has indexes 0 to 2 and the
						' loop saves rows 1 and 2.
						Dim vals(_device.DeviceDataSet.Tables("TabDiagReset").Rows.Count - 1) As Object
						For i As Integer = 1 To vals.Length - 1
							vals(i) = _device.DeviceDataSet.Tables("TabDiagReset").Rows(i)("RequestValue")
						Next
						' Columns.Remove followed by Columns.Add places RequestValue at the end of
						' the column collection. Code that reads columns by position sees a
						' different order after this step.
						_device.DeviceDataSet.Tables("TabDiagReset").Columns.Remove("RequestValue")
						_device.DeviceDataSet.Tables("TabDiagReset").Columns.Add(AggiungiCampo("RequestValue", TipoCampo.Intero, Nothing))
						' The values are restored by row index. This relies on the row order being
						' the same as when they were saved.
						_device.DeviceDataSet.Tables("TabDiagReset").Rows(0)("RequestValue") = Myv
						For i As Integer = 1 To vals.Length - 1
							_device.DeviceDataSet.Tables("TabDiagReset").Rows(i)("RequestValue") = vals(i)
						Next
						retval = True
						_device.ModificaInizialeStruttura = True
						_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "TabDiagReset modified field RequestValue"
					End If
				End If
			End If
			If _device.DeviceDataSet.Tables("TabDiagReset").Columns.Contains("ResponseValue") Then
				If _device.DeviceDataSet.Tables("TabDiagReset").Columns("ResponseValue").DataType.Name.Equals("Int16") Then
					If _device.DeviceDataSet.Tables("TabDiagReset").Rows.Count > 0 Then
						' Same order as for RequestValue: read every row, drop the column, re-add it,
						' then write the saved values back.
						Myv2 = _device.DeviceDataSet.Tables("TabDiagReset").Rows(0)("ResponseValue")
						' Same layout as for RequestValue: row 0 goes to Myv2 and rows 1 onward go
						' to vals2 by row index.
						Dim vals2(_device.DeviceDataSet.Tables("TabDiagReset").Rows.Count - 1) As Object
						For i As Integer = 1 To vals2.Length - 1
							vals2(i) = _device.DeviceDataSet.Tables("TabDiagReset").Rows(i)("ResponseValue")
						Next
						' ResponseValue also ends up after every other column, including a
						' RequestValue that was re-added just above.
						_device.DeviceDataSet.Tables("TabDiagReset").Columns.Remove("ResponseValue")
						_device.DeviceDataSet.Tables("TabDiagReset").Columns.Add(AggiungiCampo("ResponseValue", TipoCampo.Intero, Nothing))
						_device.DeviceDataSet.Tables("TabDiagReset").Rows(0)("ResponseValue") = Myv2
						For i As Integer = 1 To vals2.Length - 1
							_device.DeviceDataSet.Tables("TabDiagReset").Rows(i)("ResponseValue") = vals2(i)
						Next
						retval = True
						_device.ModificaInizialeStruttura = True
						_device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "TabDiagReset modified field ResponseValue"
					End If
				End If
			End If
		End If
		' True if either column was converted.
		Return retval
	End Function

End Class
End Namespace
