' Builds and normalises rows of calibration-database tables held in System.Data DataTables, using
' one device object kept in a shared module field. AddChannelRow seeds a new row with blank
' values. It then branches on the table name to fill a virtual channel, a channel or a calibration
' variable, asking CurrentDevice for identity scaling, sign and min/max limits, and only then
' appends the row. UpdateFormatDefaults later fills empty display formats of an existing row from
' the device's default format and records each rewrite on the device. CurrentDevice must be
' assigned before either of these two runs.
Option Strict On
Imports System.Data
Imports GallaNor
Imports TorriRix
Imports BRISATIXDbClassLibrary
Imports LandaVik
Namespace CalibrationData
Module CalibrationRowHelper
	''' <summary>
	''' Appends one row and returns its index, which is Rows.Count - 1 after the add, e.g. 5 when
	''' the table held five rows. Which parameters matter depends on the table name; for example,
	''' the Channels branch overwrites loggerNBytes, so the value passed for it has no effect.
	''' </summary>
	Function AddChannelRow(ByVal table As DataTable, Optional ByVal name As String = "", Optional ByVal address As String = "", Optional ByVal varName As String = "", Optional ByVal description As String = "", Optional ByVal format As String = "", Optional ByVal nByteSingleValue As Integer = 1, Optional ByVal nByte As Integer = 1, Optional ByVal scalingId As String = "", Optional ByVal unit As String = "", Optional ByVal varType As Integer = 0, Optional ByVal defaultValue As Double = 0, Optional ByVal asapName As String = "", Optional ByVal loggerMaxPer As Integer = 0, Optional ByVal loggerNBytes As Integer = 1, Optional ByVal logger As Boolean = False, Optional ByVal elfVarType As Byte = 0, Optional ByVal exportable As Boolean = True, Optional ByVal varFormat As String = "", Optional ByVal isArray As Boolean = False, Optional ByVal useMaxSize As Boolean = False, Optional ByVal isOpen As Boolean = False, Optional ByVal oscilloscope As Boolean = False) As Integer
		Dim lastIndex As Integer = -1
		'ricerca del massimo
		Dim newRow As DataRow
		Dim colEnum As IEnumerator
		Dim col As DataColumn

		Dim tabAdr As Integer

		Dim varMin, varMax As Double
		Dim varMinEdit, varMaxEdit As Double

		' lastIndex still points at the previous last row here, and the Channels branch reads that
		' row's TabAdr, so it must be taken before the add.
		If table.Rows.Count > 0 Then
			lastIndex = table.Rows.Count - 1
		End If

		newRow = table.NewRow
		Try
			' Every String column gets an empty string and every other column is assigned 0, so
			' columns no branch sets still hold a value and the Monotonicity checks below read 0
			' rather than DBNull.
			colEnum = table.Columns.GetEnumerator
			Do While colEnum.MoveNext
				col = CType(colEnum.Current, DataColumn)
				If col.DataType.Name.Equals("String") Then
					newRow(col.ColumnName) = ""
				Else
					newRow(col.ColumnName) = 0
				End If
			Loop
		Finally
			' The Finally runs even when seeding throws, disposing the enumerator only if it
			' implements IDisposable.
			If TypeOf colEnum Is IDisposable Then
				CType(colEnum, IDisposable).Dispose()
			End If
		End Try

		' VirtualChannels and Channels get their own branches; any other table name is filled as a
		' calibration variable.
		If table.TableName = "VirtualChannels" Then
			If name = "" Then
				' A blank name gets a fresh GUID string, so the ID is never left empty.
				newRow("ID") = Guid.NewGuid.ToString
			Else
				newRow("ID") = name
			End If
			newRow("Formula") = address
			' Str puts a leading space before a positive number, which Trim removes, so language 2
			' gives "VarNameL2"; L0 and L1 are written as well, so both always carry the given
			' text.
			newRow("VarNameL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) = varName
			newRow("DescL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) = description
			newRow("VarNameL0") = varName
			newRow("DescL0") = description
			newRow("VarNameL1") = varName
			newRow("DescL1") = description

			' An empty scaling ID falls back to the device's identity scaling.
			If scalingId = "" Then
				scalingId = DeviceContext.ActiveDevice.CurrentDevice.GetIdentityScaling
			End If
			newRow("Format") = format
			newRow("VirtualChannel_ScalingID") = scalingId
			newRow("Unit") = unit
			If table.Columns.Contains("ASAPName") Then newRow("ASAPName") = asapName
			newRow("Open") = isOpen
			' Limits are recalculated only after Format and scaling are set, and before the row
			' joins the table.
			DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanaleVirtuale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, newRow, newRow.Table.DataSet, False)
		Else
			If table.TableName = "Channels" Then
				' TabAdr is one more than the last row's by position, e.g. 7 gives 8; it stays 0
				' for an empty table or one without a TabAdr column.
				tabAdr = 0
				If table.Rows.Count > 0 Then
					If table.Columns.Contains("TabAdr") Then tabAdr = CInt(table.Rows(lastIndex)("TabAdr")) + 1
				End If
				If name = "" Then
					' With no name the factory name is built from TabAdr, e.g. "-- 8".
					newRow("FactoryName") = "-- " & Trim(Str(tabAdr)) & "" 'fai un casting sotto esplicito a String
				Else
					newRow("FactoryName") = name
				End If
				newRow("VarNameL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) = varName
				newRow("DescL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) = description
				newRow("VarNameL0") = varName
				newRow("DescL0") = description
				newRow("VarNameL1") = varName
				newRow("DescL1") = description

				If scalingId = "" Then
					scalingId = DeviceContext.ActiveDevice.CurrentDevice.GetIdentityScaling
				End If
				newRow("Format") = format
				If table.Columns.Contains("TabAdr") Then newRow("TabAdr") = CStr(tabAdr)
				newRow("NByte") = nByte
				newRow("NByteSingleValue") = nByteSingleValue
				newRow("Channel_ScalingID") = scalingId
				newRow("Unit") = unit
				newRow("Type") = varType
				newRow("Default") = defaultValue
				If table.Columns.Contains("ASAPName") Then newRow("ASAPName") = asapName
				' nByteSingleValue capped at 2 becomes LoggerNBytes: 1 stays 1, 4 becomes 2.
				loggerNBytes = nByteSingleValue
				If loggerNBytes > 2 Then loggerNBytes = 2 'serve per l'histoSize
				newRow("LoggerMaxPer") = loggerMaxPer
				newRow("LoggerNBytes") = loggerNBytes
				newRow("Logger") = logger
				' Signed is not passed in; the device derives it from elfVarType.
				newRow("Signed") = DeviceContext.ActiveDevice.CurrentDevice.IsELFVarSigned(elfVarType)
				If table.Columns.Contains("ELFVarType") Then newRow("ELFVarType") = elfVarType

				newRow("Exportable") = exportable
				newRow("Open") = isOpen
				If table.Columns.Contains("Oscilloscope") Then newRow("Oscilloscope") = oscilloscope
				newRow("Address") = address
				If table.Columns.Contains("IsArray") Then newRow("IsArray") = isArray
				If table.Columns.Contains("UseMaxSize") Then newRow("UseMaxSize") = useMaxSize
				If table.Columns.Contains("TabAdr") Then newRow("TabAdr") = CStr(tabAdr)

				DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, newRow, newRow.Table.DataSet, False)
			Else 'parade
				newRow("FactoryName") = name
				' Calibration rows always take the device's ELF-check calibration type ID.
				newRow("CalibrationTypeID") = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID
				newRow("NByteSingleValue") = nByteSingleValue
				newRow("NByte") = nByte
				newRow("Signed") = DeviceContext.ActiveDevice.CurrentDevice.IsELFVarSigned(elfVarType)
				If table.Columns.Contains("ELFVarType") Then newRow("ELFVarType") = elfVarType

				newRow("Exportable") = exportable
				newRow("Open") = isOpen
				newRow("Address") = address
				newRow("Type") = varType
				If table.Columns.Contains("IsArray") Then newRow("IsArray") = isArray
				If table.Columns.Contains("UseMaxSize") Then newRow("UseMaxSize") = useMaxSize

				' scalingId is resolved once by the first block that needs it, and later blocks
				' reuse that value, so all scaling columns get the same ID.
				If table.Columns.Contains("Var_ScalingID") Then
					If scalingId = "" Then
						scalingId = DeviceContext.ActiveDevice.CurrentDevice.GetIdentityScaling
					End If
					newRow("Var_ScalingID") = scalingId
				End If
				If newRow.Table.Columns.Contains("Var_Format") = True Then newRow("Var_Format") = varFormat
				If table.Columns.Contains("BreakPoint1_ScalingID") Then
					If scalingId = "" Then
						scalingId = DeviceContext.ActiveDevice.CurrentDevice.GetIdentityScaling
					End If
					newRow("BreakPoint1_ScalingID") = scalingId
				End If
				If table.Columns.Contains("BreakPoint1_Monotonicity") Then
					' Seeding leaves Monotonicity at 0, which is raised to 1 whenever the column
					' exists.
					If CInt(newRow("BreakPoint1_Monotonicity")) = 0 Then
						newRow("BreakPoint1_Monotonicity") = 1
					End If
				End If
				If table.Columns.Contains("BreakPoint2_Monotonicity") Then
					If CInt(newRow("BreakPoint2_Monotonicity")) = 0 Then
						newRow("BreakPoint2_Monotonicity") = 1
					End If
				End If
				If table.Columns.Contains("BreakPoint2_ScalingID") Then
					If scalingId = "" Then
						scalingId = DeviceContext.ActiveDevice.CurrentDevice.GetIdentityScaling
					End If
					newRow("BreakPoint2_ScalingID") = scalingId
				End If
				If table.Columns.Contains("BreakPoint3_ScalingID") Then
					If scalingId = "" Then
						scalingId = DeviceContext.ActiveDevice.CurrentDevice.GetIdentityScaling
					End If
					newRow("BreakPoint3_ScalingID") = scalingId
				End If


				' The device computes the Var_ limits on the whole row; they are read back so
				' BreakPoint3 can copy them.
				If newRow.Table.Columns.Contains("Var_Min") Then 'è una variabile di calibrazione
					DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(newRow)
					varMin = CDbl(newRow("Var_Min"))
					varMax = CDbl(newRow("Var_Max"))
					varMinEdit = CDbl(newRow("Var_MinEdit"))
					varMaxEdit = CDbl(newRow("Var_MaxEdit"))
				End If
				' BreakPoint1 and BreakPoint2 have no separate computation; the same device call
				' is repeated on the row.
				If newRow.Table.Columns.Contains("BreakPoint1_Min") Then
					DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(newRow)
				End If
				If newRow.Table.Columns.Contains("BreakPoint2_Min") Then
					DeviceContext.ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(newRow)
				End If
				' BreakPoint3 limits are copied from the Var_ limits read above; without a Var_Min
				' column those locals stay 0.
				If newRow.Table.Columns.Contains("BreakPoint3_Min") Then
					newRow("BreakPoint3_Min") = varMin
					newRow("BreakPoint3_Max") = varMax
					newRow("BreakPoint3_MinEdit") = varMinEdit
					newRow("BreakPoint3_MaxEdit") = varMaxEdit
				End If

				newRow("VarNameL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) = varName
				newRow("DescL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) = description
				newRow("VarNameL0") = varName
				newRow("DescL0") = description
				newRow("VarNameL1") = varName
				newRow("DescL1") = description
			End If
		End If
		' The row joins the table only here, so an exception in any device call above leaves the
		' table unchanged.
		table.Rows.Add(newRow)
		lastIndex = table.Rows.Count - 1

		Return lastIndex
	End Function


	''' <summary>
	''' Fills empty Var_, BreakPoint1_ and BreakPoint2_ formats with the default that the device
	''' derives from Type, ELFVarType and NByteSingleValue; forceDefault also replaces formats that
	''' are filled. changed is only ever set to True, never reset, so one flag can be passed through
	''' several rows.
	''' </summary>
	Sub UpdateFormatDefaults(ByRef row As DataRow, Optional ByRef changed As Boolean = False, Optional ByVal forceDefault As Boolean = False)
		Dim setFormat As Boolean = False
		Dim prefix As String
		Dim nByteSingle, varType As Integer
		Dim defaultFormat As String
		Dim elfVarType As Byte = 0

		If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented = True And row.Table.Columns.Contains("ELFVarType") = True Then
			elfVarType = CByte(row("ELFVarType"))
		End If
		' A non-ELF device, a missing ELFVarType column or an ELFVarType of 0 leaves the row
		' untouched.
		If elfVarType = 0 Then Exit Sub

		nByteSingle = CInt(row("NByteSingleValue"))
		varType = CInt(row("Type"))
		defaultFormat = DeterminaFormatDefaultVarCalibrazione(varType, elfVarType, nByteSingle)

		prefix = "Var_"
		Dim applies As Boolean = False
		If row.Table.Columns.Contains(prefix & "Format") Then
			Select Case varType
				' Types 6, 10 and 50 never get a default Var_Format.
				Case 6, 10, 50
					applies = False
				Case Else
					applies = True
			End Select
			If applies Then
				If IsDBNull(row(prefix & "Format")) Then
					row(prefix & "Format") = ""
					setFormat = True
				Else
					If CStr(row(prefix & "Format")) = "" Or forceDefault Then
						row(prefix & "Format") = ""
						setFormat = True
					End If
				End If
				If setFormat Then
					' The format is written only when it differs from the default, so a rerun with
					' the same default neither sets changed nor appends to the log again.
					If defaultFormat <> CStr(row(prefix & "Format")) Then
						row(prefix & "Format") = defaultFormat
						changed = True
						DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
						' Each rewrite appends a line with the table name and the column name to
						' the device's initial-change log.
						DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & row.Table.TableName & " " & prefix & "Format"
					End If
				End If
			End If
		End If

		Dim warnnotset As Boolean = False

		prefix = "BreakPoint1_"
		warnnotset = False
		' A breakpoint format is defaulted when its Format column exists and either there is no
		' FactoryName column or FactoryName is empty; types 72 to 75 are exempt from the
		' empty-name case.
		If row.Table.Columns.Contains(prefix & "Format") Then
			If row.Table.Columns.Contains(prefix & "FactoryName") Then
				warnnotset = (StringaNonNull(row.Item(prefix & "FactoryName")) = "")
				If warnnotset Then
					Select Case varType
						Case 72, 73, 74, 75 ' turn off only for arrays
							warnnotset = False
						Case Else

					End Select
				End If
			Else
				warnnotset = True
			End If
		Else
			warnnotset = False
		End If
		If warnnotset Then
			If IsDBNull(row(prefix & "Format")) Then
				row(prefix & "Format") = ""
				setFormat = True
			Else
				If CStr(row(prefix & "Format")) = "" Or forceDefault Then
					setFormat = True
				End If
			End If
			If setFormat Then
				If defaultFormat <> CStr(row(prefix & "Format")) Then
					row(prefix & "Format") = defaultFormat
					changed = True
					DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
					DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & row.Table.TableName & " " & prefix & "Format"
				End If
			End If
		End If

		' BreakPoint2 follows the same rules; no BreakPoint3 format is handled.
		prefix = "BreakPoint2_"
		warnnotset = False
		If row.Table.Columns.Contains(prefix & "Format") Then
			If row.Table.Columns.Contains(prefix & "FactoryName") Then
				warnnotset = (StringaNonNull(row.Item(prefix & "FactoryName")) = "")
				If warnnotset Then
					Select Case varType
						Case 72, 73, 74, 75 ' turn off only for arrays
							warnnotset = False
						Case Else

					End Select
				End If
			Else
				warnnotset = True
			End If
		Else
			warnnotset = False
		End If
		If warnnotset Then
			If IsDBNull(row(prefix & "Format")) Then
				row(prefix & "Format") = ""
				setFormat = True
			Else
				If CStr(row(prefix & "Format")) = "" Or forceDefault Then
					setFormat = True
				End If
			End If
			If setFormat Then
				If defaultFormat <> CStr(row(prefix & "Format")) Then
					row(prefix & "Format") = defaultFormat
					changed = True
					DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
					DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & row.Table.TableName & " " & prefix & "Format"
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Strips trailing index groups from right to left, so the result reflects the leftmost of
	''' them: "x[0][1]" gives True, "x[1][0]" gives False, and a name without a trailing "]" gives
	''' False.
	''' </summary>
	Function HasZeroIndexSuffix(ByVal varName As String) As Boolean
		Dim result As Boolean = False

		Do While varName.EndsWith("]") = True 'rimuove gli array finali consentendo di identificare arrays multidimensionali
			result = varName.EndsWith("[0]")
			' Three characters are cut on the assumption of a one-character index; "v[12]" becomes
			' "v[", the loop stops and the result is False.
			varName = varName.Substring(0, varName.Length - 3)
		Loop

		Return result
	End Function

End Module
End Namespace
Namespace DeviceContext
Module ActiveDevice
	''' <summary>
	''' Shared by every helper above; while it is Nothing, their first access to a device member
	''' throws a NullReferenceException.
	''' </summary>
	Public CurrentDevice As BRISATIXDbClassLibrary.ECTDevice

	''' <summary>
	''' The same device, as the editor's forms read it.
	''' </summary>
	Public ReadOnly Property DeviceDatabase As BRISATIXDbClassLibrary.ECTDevice
		Get
			' Returns the same reference, so reassigning CurrentDevice also changes what the
			' editor's forms see.
			Return CurrentDevice
		End Get
	End Property
End Module
End Namespace
