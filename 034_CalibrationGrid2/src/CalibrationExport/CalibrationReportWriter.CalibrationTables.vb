' Turns one calibration object into rows of a report DataSet. It can first download the object's
' bytes from the device, then decodes axis breakpoints and values into parallel grids of formatted
' text (TestoValore) and binary text (TestoValoreBin). Curve-shaped objects write one row to
' CalibrationCurves, map-shaped objects to CalibrationMaps, and codes 60/61 to
' CalibrationSharedAxes. Each object also gets one CalibrationArrayTopRow row and one or more
' CalibrationArrayDataRow rows, keyed by ArrayIndex. The decoding reads the global
' ApplicationState.Calibrations and sets the object's GiaLetto flag, so a later call for the same
' object skips the download.
Imports App.State
Imports CalibrationGrid2
Imports GallaNor
Imports LandaVik.StringModule

Namespace CalibrationExport
	Partial Module CalibrationReportWriter

		''' <summary>
		''' Fills the report tables for object objIndex of calibration calIndex, branching on the
		''' object's tipo code. groupId is stored, cleaned by PULISCI_STRINGA_PER_XML, in GroupID.
		''' useMax goes to FormatOrMax together with each riga's Format for every number formatted
		''' here. ds must already hold the named tables with the columns assigned below; a missing
		''' table or column makes the indexer throw. calIndex and objIndex must be valid indexes
		''' into ApplicationState. A tipo code not listed in the Select adds nothing to ds.
		''' </summary>
		Public Sub FillCalibrationTables(ByVal ds As DataSet, ByVal calIndex As Integer, ByVal objIndex As Integer, ByVal groupId As String, ByVal useMax As Boolean)

			' divisore is the step between computed equi-spaced breakpoints. delta holds each
			' scaled physical value before it is formatted, and also serves as the running
			' breakpoint in the equi-spaced loops.
			Dim divisore As Double
			Dim delta As Double

			Dim rowHeader As String
			Dim rowheader2 As String
			Dim TestoValorePhysTop As String
			Dim TestoValorePhysSingolo As String
			Dim RepreesentataioneStringaTopRow As String
			Dim RepreesentataioneStringaRowData As String
			' Row 0 of both grids holds headers and column 0 holds axis labels. For curves, rows
			' 1..Bp1Count have the breakpoint in column 0 and the value in column 1. For maps, row
			' 0 columns 1..Bp1Count hold the first axis and rows 1..Bp2Count hold the second axis
			' plus the grid cells.
			Dim TestoValore As String(,)
			Dim TestoValoreBin As String(,)
			Dim lowerbound As Integer
			Dim len2 As Integer
			Dim len3 As Integer
			Dim j As Integer
			Dim k As Integer

			' Raw cell contents as read from Calibration_0based_Array or returned ByRef by
			' ReadValueFromBytes, before scaling.
			Dim Value As ULong

			' Offset, counted in cells from byte_inizio, of the next block to read. Stored axes
			' are skipped by adding their counts. It starts at 0 and each case sets it before the
			' reads that depend on it.
			Dim AssoluteStart As Integer
			Dim AssoluteEnd As Integer
			Dim InizioDownload As Integer

			Dim add As Integer
			' Cell index of one map entry: the start offset plus a row-major position with
			' Bp1Count cells per row.
			Dim sottotabella As Integer

			Dim ReadAlwaysFromPC As Boolean

			' Passed unchanged as the last argument of every ReadValueFromBytes call below.
			ReadAlwaysFromPC = True

			' lowerbound is a minimum width of 15 that curve branches raise to the header length
			' plus 4.
			lowerbound = 15
			len3 = 6

			Dim dr As DataRow

			' Every dotted member below belongs to this object descriptor, including GiaLetto,
			' which the download steps set.
			With ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)

				' tipo picks the memory layout. Each group of codes decodes its axes and values
				' its own way and writes to a different header table.
				Select Case .tipo

					' A lone axis: Bp1Count values read from byte_inizio and scaled with riga(3).
					' The column-0 labels are the positions 1..Bp1Count.
					Case 60, 61

						' Upper bounds are inclusive, so rows 0..Bp1Count and columns 0..1 exist;
						' row 0 holds the headers.
						ReDim TestoValore(.Bp1Count, 1)
						ReDim TestoValoreBin(.Bp1Count, 1)

						rowHeader = ""

						TestoValore(0, 0) = rowHeader

						' The spaces are trimmed off here, but the padded form is what becomes the
						' RowHeader of the data row further down.
						rowheader2 = " " & Trim(.riga(3).VarName) & " "
						TestoValore(0, 1) = Trim(rowheader2)

						' Downloads only when the table type is 1 and the object has not been
						' read. GiaLetto is set only when DownloadCalibrationRange returns True,
						' so a failed download is tried again on the next call. The end address is
						' inclusive; AssoluteStart is still 0 here.
						If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
							If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte + AssoluteStart, .byte_inizio.QByte + AssoluteStart + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
						End If

						' Rows.Add with a single argument seeds the first column with 1 and
						' returns the new row, whose named columns are filled next.
						dr = ds.Tables("CalibrationSharedAxes").Rows.Add(1)
						dr("Var_Signed") = .Signed
						dr("Var_ItemSize") = .BytesSingolaVar
						dr("Exportable") = .Exportable
						dr("Notes") = .Notes

						TestoValorePhysTop = ""
						RepreesentataioneStringaTopRow = ""

						TestoValorePhysSingolo = ""
						RepreesentataioneStringaRowData = ""

						' Each iteration fills one grid row and appends to the four "; "-joined
						' strings that become the top and data rows.
						For j = 0 To .Bp1Count - 1

							TestoValore(j + 1, 0) = j + 1
							TestoValoreBin(j + 1, 0) = j + 1

							' Each value is fetched at byte_inizio plus j times the item size.
							' With BytesSingolaVar = 2, j = 3 reads at byte_inizio + 6.
							If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), .byte_inizio.QByte + j * .BytesSingolaVar, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

							End If

							' Converts the raw Value to a physical number using the size and sign
							' of this object.
							delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

							TestoValore(j + 1, 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format))
							' The binary text is built by EvneZa.SegnaBinario from the raw Value
							' and this object's descriptor, then trimmed.
							TestoValoreBin(j + 1, 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							' The separator goes in only once the string is non-empty, so three
							' entries give "1; 2; 3" with no leading separator.
							If TestoValorePhysSingolo <> "" Then TestoValorePhysSingolo = TestoValorePhysSingolo & "; "
							TestoValorePhysSingolo = TestoValorePhysSingolo & TestoValore(j + 1, 0)

							If RepreesentataioneStringaRowData <> "" Then RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & "; "
							RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & TestoValoreBin(j + 1, 0)

							If TestoValorePhysTop <> "" Then TestoValorePhysTop = TestoValorePhysTop & "; "
							TestoValorePhysTop = TestoValorePhysTop & TestoValore(j + 1, 1)

							If RepreesentataioneStringaTopRow <> "" Then RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & "; "
							RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & TestoValoreBin(j + 1, 1)

						Next

						' These identity fields are written after the loop, so dr still points at
						' the CalibrationSharedAxes row added above.
						dr("ArrayIndex") = objIndex
						dr("GroupID") = PULISCI_STRINGA_PER_XML(groupId)
						dr("FactoryName") = PULISCI_STRINGA_PER_XML(.FactoryName)
						' The name and description arrays are indexed with LanguageIndex + 1, so
						' index 0 is never read here.
						dr("VarName") = PULISCI_STRINGA_PER_XML(.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
						dr("ASAPName") = PULISCI_STRINGA_PER_XML(.ASAPName)
						dr("Desc") = PULISCI_STRINGA_PER_XML(.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))
						dr("BreakPoint1_Count") = .Bp1Count
						dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(.riga(3).VarName)
						dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
						dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
						dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(.riga(3).Unita)

						' Top and data rows are added only when none exists yet for this
						' ArrayIndex. A second call for the same object still adds another header
						' row but no duplicate grid rows.
						If ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex = " & CStr(objIndex)).Length = 0 Then

							' The top row holds the positions 1..n in both Values and BinValues
							' under the header "#".
							dr = ds.Tables("CalibrationArrayTopRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							dr("RowHeader") = "#"
							dr("Values") = TestoValorePhysSingolo
							dr("BinValues") = RepreesentataioneStringaRowData

							' The data row holds the scaled values and their binary text under the
							' axis name from riga(3).
							dr = ds.Tables("CalibrationArrayDataRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							dr("RowHeader") = rowheader2
							dr("Values") = TestoValorePhysTop
							dr("BinValues") = RepreesentataioneStringaTopRow

						End If

					' A curve: one axis scaled with riga(3) and Bp1Count values scaled with
					' riga(2). The axis can be virtual, taken from another object, computed as
					' equi-spaced, or stored ahead of the values.
					Case 2, 62, 72

						ReDim TestoValore(.Bp1Count, 1)
						ReDim TestoValoreBin(.Bp1Count, 1)

						' A virtual axis shows " # " as its header; otherwise the axis variable
						' name is used.
						If .BpVirtuali Then
							rowHeader = " # "
						Else
							rowHeader = " " & Trim(.riga(3).VarName) & " "
						End If

						TestoValore(0, 0) = Trim(rowHeader)

						' Example: a header " Speed " of length 7 gives 11, which is below 15, so
						' lowerbound stays 15; a 14-character header would raise it to 18.
						If (Len(rowHeader) + 4) > lowerbound Then lowerbound = Len(rowHeader) + 4

						rowheader2 = " " & Trim(.riga(2).VarName) & " "
						TestoValore(0, 1) = Trim(rowheader2)

						' AssoluteStart is still 0 here, so the inclusive range is byte_inizio
						' through byte_inizio + lunghezza_in_bytes - 1.
						If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
							If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte + AssoluteStart, .byte_inizio.QByte + AssoluteStart + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
						End If

						' Exportable and Notes are set first; the breakpoint columns depend on the
						' branch below, and the identity columns follow after it.
						dr = ds.Tables("CalibrationCurves").Rows.Add(New Object() {1})

						dr("Exportable") = .Exportable
						dr("Notes") = .Notes

						' The axis belongs to another object, found through Bp1SharedAxes_Index.
						' Its count, label, limits and unit describe breakpoint 1.
						If .ArrayConAssiCondivisi Then
							Dim ss As OggettoDescrittoreClassFromDatabase

							' ss is that other descriptor in the same calibration; its
							' byte_inizio, riga(3) and item size drive the axis decoding.
							ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_Index)

							dr("BreakPoint1_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_FactoryName)
							dr("BreakPoint1_Count") = ss.Bp1Count
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
							' Limits come from the shared axis object, but they are formatted with
							' this object's own riga(3).Format.
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

							' Axis cells are taken straight from Calibration_0based_Array, one
							' element per breakpoint from ss.byte_inizio, and scaled with the
							' shared object's own settings.
							For j = 0 To ss.Bp1Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(ss.byte_inizio.QByte + j)
								delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
								TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
								TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

							' AssoluteStart has not been changed in this branch, so it is 0 and
							' the values start at this object's byte_inizio.
							For j = 0 To .Bp1Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j + AssoluteStart)
								delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
								TestoValore(j + 1, 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
								TestoValoreBin(j + 1, 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

							' The header is rebuilt from the shared axis name, replacing the one
							' set before the branch, because rowHeader becomes the top row's
							' RowHeader.
							rowHeader = " " & Trim(ss.riga(3).VarName) & " "
							TestoValore(0, 0) = Trim(rowHeader)
							If (Len(rowHeader) + 4) > lowerbound Then lowerbound = Len(rowHeader) + 4

							rowheader2 = " " & Trim(.riga(2).VarName) & " "
							TestoValore(0, 1) = Trim(rowheader2)

						Else

							' The object's own axis: its count is written here and the rest of the
							' breakpoint columns depend on BpVirtuali.
							dr("BreakPoint1_Count") = .Bp1Count
							If .BpVirtuali Then

								dr("BreakPoint1_FactoryName") = ""
								dr("BreakPoint1_Label") = ""
								dr("BreakPoint1_MinEdit") = ""
								dr("BreakPoint1_MaxEdit") = ""
								dr("BreakPoint1_Unit") = ""

								' Virtual breakpoints are just positions 1..Bp1Count, with the
								' same text in both grids.
								For j = 0 To .Bp1Count - 1
									TestoValore(j + 1, 0) = CStr(j + 1)
									TestoValoreBin(j + 1, 0) = CStr(j + 1)
								Next
								' No axis cells precede the values, so the values loop reads from
								' byte_inizio.
								AssoluteStart = 0

							Else
								dr("BreakPoint1_FactoryName") = ""
								dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(.riga(3).VarName)
								dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
								dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
								dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(.riga(3).Unita)

								' Chooses how the breakpoints are obtained: read from memory (0)
								' or computed as equi-spaced from the scaling of raw 0 and 255 (1
								' to 3).
								Select Case .RangeCorrectionModeForEquiSpacedBP

									Case 0

										' Mode 0: the axis is stored at byte_inizio, one element
										' per breakpoint.
										For j = 0 To .Bp1Count - 1

											Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j)
											delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

											TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format))
											TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

										Next

										' Values follow the stored axis. Example: byte_inizio 200
										' and Bp1Count 8 put the axis at 200..207 and the first
										' value at 208.
										AssoluteStart = .Bp1Count

									Case 1

										With .riga(3)
											' solo per gli intervalli equi-spaziati

											divisore = (.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False))
											' divido per 256-1

											divisore = divisore / ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count
											' Mode 1 starts one step above the scaled value of raw
											' 0. If raw maps to itself and Bp1Count is 5, the step
											' is 255 / 5 = 51 and the breakpoints are 51, 102,
											' 153, 204, 255.
											delta = .Scaling.BintoingDouble_X(0, 1, False) + (divisore)

											' ora Delta corrisponde al valore del breakpoint iniziale
											For j = 0 To (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count - 1)
												TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .Format))
												' The binary column is made by converting the
												' computed breakpoint back to raw with the same
												' one-byte unsigned settings used for scaling.
												TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(.Scaling.Ingtobin_X(delta, 1, False, False), ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim
												delta = delta + (divisore)
											Next

										End With

										' Computed axes take no memory, so the values start at
										' byte_inizio.
										AssoluteStart = 0

									' modifica del 30/08/2008
									Case 2 ' RIALLINEAMENTO DEL LIMITE INFERIORE E SUPERIORE

										With .riga(3)
											' solo per gli intervalli equi-spaziati

											divisore = (.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False))
											' divido per 256-1

											divisore = divisore / ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count
											' Mode 2 uses the same step as mode 1 but starts at
											' the scaled value of raw 0. With the identity
											' example: 0, 51, 102, 153, 204.
											delta = .Scaling.BintoingDouble_X(0, 1, False)

											' ora Delta corrisponde al valore del breakpoint iniziale
											For j = 0 To (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count - 1)
												TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .Format))

												TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(.Scaling.Ingtobin_X(delta, 1, False, False), ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim
												delta = delta + divisore
											Next

										End With

										' As in mode 1, the values start directly at byte_inizio.
										AssoluteStart = 0

									Case 3

										' solo per gli intervalli equi-spaziati

										With .riga(3)

											' Mode 3 divides the span by Bp1Count - 1, so the
											' first and last breakpoints hit the scaled values of
											' raw 0 and 255. With identity and Bp1Count 5 the step
											' is 63.75, giving 0, 63.75, 127.5, 191.25, 255.
											divisore = (.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False))
											' divido per 256-1

											divisore = divisore / (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count - 1)
											delta = .Scaling.BintoingDouble_X(0, 1, False)

											' ora Delta corrisponde al valore del breakpoint iniziale
											For j = 0 To (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count - 1)
												TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .Format))

												TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(.Scaling.Ingtobin_X(delta, 1, False, False), ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim
												delta = delta + divisore
											Next

										End With

										' Computed axis, so no offset before the values.
										AssoluteStart = 0

								End Select

							End If

							' Values are read one element per cell at byte_inizio + AssoluteStart,
							' which is 0 or Bp1Count as set by the branch above, and scaled with
							' riga(2).
							For j = 0 To .Bp1Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j + AssoluteStart)
								delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
								TestoValore(j + 1, 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
								TestoValoreBin(j + 1, 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

						End If

						' The identity and value columns are filled only after all decoding, so dr
						' still refers to the CalibrationCurves row.
						dr("ArrayIndex") = objIndex
						dr("GroupID") = PULISCI_STRINGA_PER_XML(groupId)
						dr("FactoryName") = PULISCI_STRINGA_PER_XML(.FactoryName)
						dr("VarName") = PULISCI_STRINGA_PER_XML(.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
						dr("ASAPName") = PULISCI_STRINGA_PER_XML(.ASAPName)
						dr("Desc") = PULISCI_STRINGA_PER_XML(.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))

						' Limits of the curve values, formatted with riga(2)'s format.
						dr("Var_MinEdit") = FORMATTA_VALORE(.riga(2).MinEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_MaxEdit") = FORMATTA_VALORE(.riga(2).MaxEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_Unit") = PULISCI_STRINGA_PER_XML(.riga(2).Unita)
						dr("Var_Signed") = .Signed
						dr("Var_ItemSize") = .BytesSingolaVar

						TestoValorePhysTop = ""
						RepreesentataioneStringaTopRow = ""

						TestoValorePhysSingolo = ""
						RepreesentataioneStringaRowData = ""

						' Builds the four joined strings: column 0 (axis) goes to the top row and
						' column 1 (values) to the data row, each in physical and binary form.
						For j = 0 To .Bp1Count - 1

							If RepreesentataioneStringaRowData <> "" Then RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & "; "
							RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & TestoValoreBin(j + 1, 0)

							If RepreesentataioneStringaTopRow <> "" Then RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & "; "
							RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & TestoValoreBin(j + 1, 1)

							If TestoValorePhysSingolo <> "" Then TestoValorePhysSingolo = TestoValorePhysSingolo & "; "
							TestoValorePhysSingolo = TestoValorePhysSingolo & TestoValore(j + 1, 0)

							If TestoValorePhysTop <> "" Then TestoValorePhysTop = TestoValorePhysTop & "; "
							TestoValorePhysTop = TestoValorePhysTop & TestoValore(j + 1, 1)

						Next

						' Same once-per-ArrayIndex guard as above.
						If ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex = " & CStr(objIndex)).Length = 0 Then

							dr = ds.Tables("CalibrationArrayTopRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							' Unlike the 60/61 branch, the top row carries the padded axis header
							' and the axis breakpoints rather than positions.
							dr("RowHeader") = rowHeader
							dr("Values") = TestoValorePhysSingolo
							dr("BinValues") = RepreesentataioneStringaRowData

							dr = ds.Tables("CalibrationArrayDataRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							dr("RowHeader") = rowheader2
							dr("Values") = TestoValorePhysTop
							dr("BinValues") = RepreesentataioneStringaTopRow

						End If

					' Curve with its axis either stored ahead of the values or taken from another
					' object. This branch has no virtual axis and no computed breakpoints.
					Case 7, 67

						ReDim TestoValore(.Bp1Count, 1)
						ReDim TestoValoreBin(.Bp1Count, 1)

						rowHeader = " " & Trim(.riga(3).VarName) & " "
						TestoValore(0, 0) = Trim(rowHeader)

						If (Len(rowHeader) + 4) > lowerbound Then lowerbound = Len(rowHeader) + 4

						rowheader2 = " " & Trim(.riga(2).VarName) & " "
						TestoValore(0, 1) = Trim(rowheader2)

						' The download range here is computed without AssoluteStart: byte_inizio
						' through byte_inizio + lunghezza_in_bytes - 1.
						If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
							If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte, .byte_inizio.QByte + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
						End If

						dr = ds.Tables("CalibrationCurves").Rows.Add(New Object() {1})

						dr("Exportable") = .Exportable
						dr("Notes") = .Notes

						' Shared axis: breakpoint 1 metadata and cells come from the object at
						' Bp1SharedAxes_Index.
						If .ArrayConAssiCondivisi Then
							Dim ss As OggettoDescrittoreClassFromDatabase

							ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_Index)

							dr("BreakPoint1_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_FactoryName)
							dr("BreakPoint1_Count") = ss.Bp1Count
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

							' One array element per shared breakpoint from ss.byte_inizio, scaled
							' with ss's riga(3), size and sign.
							For j = 0 To ss.Bp1Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(ss.byte_inizio.QByte + j)
								delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
								TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
								TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

							' The header is rebuilt from the shared axis name so the top row
							' reports the axis actually shown.
							rowHeader = " " & Trim(ss.riga(3).VarName) & " "
							TestoValore(0, 0) = Trim(rowHeader)
							If (Len(rowHeader) + 4) > lowerbound Then lowerbound = Len(rowHeader) + 4

							rowheader2 = " " & Trim(.riga(2).VarName) & " "
							TestoValore(0, 1) = Trim(rowheader2)

						Else

							' Own axis, stored first at byte_inizio; the offset set just after
							' this block skips it.
							dr("BreakPoint1_FactoryName") = ""
							dr("BreakPoint1_Count") = .Bp1Count
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(.riga(3).VarName)
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(.riga(3).Unita)

							' Axis cell j is element byte_inizio + j, scaled with riga(3).
							For j = 0 To .Bp1Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j)
								delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

								TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format))
								TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

						End If

						' The values start after this object's own Bp1Count axis cells; with a shared
						' axis (type 67) they start at byte_inizio.
						AssoluteStart = If(.ArrayConAssiCondivisi, 0, .Bp1Count)

						' Example with an own axis of 6 points at byte_inizio 40: values are read
						' from 46..51. With a shared axis they are read from 40..45.
						For j = 0 To .Bp1Count - 1

							Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j + AssoluteStart)
							delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
							TestoValore(j + 1, 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
							TestoValoreBin(j + 1, 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

						Next

						' Identity and value metadata go into the CalibrationCurves row added
						' before the branch.
						dr("ArrayIndex") = objIndex
						dr("GroupID") = PULISCI_STRINGA_PER_XML(groupId)
						dr("FactoryName") = PULISCI_STRINGA_PER_XML(.FactoryName)
						dr("VarName") = PULISCI_STRINGA_PER_XML(.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
						dr("ASAPName") = PULISCI_STRINGA_PER_XML(.ASAPName)
						dr("Desc") = PULISCI_STRINGA_PER_XML(.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))

						dr("Var_MinEdit") = FORMATTA_VALORE(.riga(2).MinEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_MaxEdit") = FORMATTA_VALORE(.riga(2).MaxEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_Unit") = PULISCI_STRINGA_PER_XML(.riga(2).Unita)
						dr("Var_Signed") = .Signed
						dr("Var_ItemSize") = .BytesSingolaVar

						TestoValorePhysTop = ""
						RepreesentataioneStringaTopRow = ""

						TestoValorePhysSingolo = ""
						RepreesentataioneStringaRowData = ""

						' The same four-string join as in the other curve branches: axis to the
						' top row, values to the data row.
						For j = 0 To .Bp1Count - 1

							If RepreesentataioneStringaRowData <> "" Then RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & "; "
							RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & TestoValoreBin(j + 1, 0)

							If RepreesentataioneStringaTopRow <> "" Then RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & "; "
							RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & TestoValoreBin(j + 1, 1)

							If TestoValorePhysSingolo <> "" Then TestoValorePhysSingolo = TestoValorePhysSingolo & "; "
							TestoValorePhysSingolo = TestoValorePhysSingolo & TestoValore(j + 1, 0)

							If TestoValorePhysTop <> "" Then TestoValorePhysTop = TestoValorePhysTop & "; "
							TestoValorePhysTop = TestoValorePhysTop & TestoValore(j + 1, 1)

						Next

						' Adds the two grid rows once per ArrayIndex.
						If ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex = " & CStr(objIndex)).Length = 0 Then

							dr = ds.Tables("CalibrationArrayTopRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							dr("RowHeader") = rowHeader
							dr("Values") = TestoValorePhysSingolo
							dr("BinValues") = RepreesentataioneStringaRowData

							dr = ds.Tables("CalibrationArrayDataRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							dr("RowHeader") = rowheader2
							dr("Values") = TestoValorePhysTop
							dr("BinValues") = RepreesentataioneStringaTopRow

						End If

					' A map with two axes: Bp1Count columns (riga(3)) by Bp2Count rows (riga(4)),
					' with cells scaled by riga(2). The axes are virtual, read from memory, taken
					' from other objects, or computed as equi-spaced.
					Case 3, 63, 73

						' Extents are Bp2Count + 1 rows by Bp1Count + 1 columns. Row 0 and column
						' 0 hold the axes, and indexes 1..count hold the cells.
						ReDim TestoValore(.Bp2Count + 1, .Bp1Count + 1)
						ReDim TestoValoreBin(.Bp2Count + 1, .Bp1Count + 1)

						' All descriptive columns are written up front; breakpoint columns may be
						' overwritten by the shared-axis branches.
						dr = ds.Tables("CalibrationMaps").Rows.Add(New Object() {1})
						dr("ArrayIndex") = objIndex
						dr("GroupID") = PULISCI_STRINGA_PER_XML(groupId)
						dr("FactoryName") = PULISCI_STRINGA_PER_XML(.FactoryName)
						dr("VarName") = PULISCI_STRINGA_PER_XML(.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
						dr("ASAPName") = PULISCI_STRINGA_PER_XML(.ASAPName)
						dr("Desc") = PULISCI_STRINGA_PER_XML(.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))

						dr("Var_MinEdit") = FORMATTA_VALORE(.riga(2).MinEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_MaxEdit") = FORMATTA_VALORE(.riga(2).MaxEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_Unit") = PULISCI_STRINGA_PER_XML(.riga(2).Unita)
						dr("Var_Signed") = .Signed
						dr("Var_ItemSize") = .BytesSingolaVar
						dr("Exportable") = .Exportable
						dr("Notes") = .Notes

						' Virtual axes: both breakpoint descriptions are blank and the labels are
						' positions.
						If .BpVirtuali Then

							dr("BreakPoint1_FactoryName") = ""
							dr("BreakPoint1_Count") = .Bp1Count
							dr("BreakPoint1_Label") = ""
							dr("BreakPoint1_MinEdit") = ""
							dr("BreakPoint1_MaxEdit") = ""
							dr("BreakPoint1_Unit") = ""
							dr("BreakPoint2_FactoryName") = ""
							dr("BreakPoint2_Count") = .Bp2Count
							dr("BreakPoint2_Label") = ""
							dr("BreakPoint2_MinEdit") = ""
							dr("BreakPoint2_MaxEdit") = ""
							dr("BreakPoint2_Unit") = ""

							If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
								' AssoluteStart is still 0 here, so the inclusive end is
								' byte_inizio + lunghezza_in_bytes - 1.
								If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte, .byte_inizio.QByte + AssoluteStart + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
							End If

							' Column labels 1..Bp1Count go into row 0, and row labels 1..Bp2Count
							' into column 0.
							For j = 0 To .Bp1Count - 1
								TestoValore(0, j + 1) = CStr(j + 1)
								TestoValoreBin(0, j + 1) = CStr(j + 1)
							Next

							For j = 0 To .Bp2Count - 1
								TestoValore(j + 1, 0) = CStr(j + 1)
								TestoValoreBin(j + 1, 0) = CStr(j + 1)
							Next

							' No axes are stored, so the grid starts at byte_inizio.
							AssoluteStart = 0
							For j = 1 To .Bp2Count
								For k = 1 To .Bp1Count

									' Row-major index: for Bp1Count 4, cell (j = 2, k = 3) is
									' byte_inizio + 0 + 1*4 + 2 = byte_inizio + 6.
									sottotabella = .byte_inizio.QByte + AssoluteStart
									sottotabella = sottotabella + (j - 1) * .Bp1Count
									sottotabella = sottotabella + (k - 1)

									Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(sottotabella)
									delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

									TestoValore(j, k) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
									TestoValoreBin(j, k) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

								Next
							Next

						Else

							' Own axes: labels, limits and units come from riga(3) for the columns
							' and riga(4) for the rows.
							dr("BreakPoint1_FactoryName") = ""
							dr("BreakPoint1_Count") = .Bp1Count
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(.riga(3).VarName)
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(.riga(3).Unita)
							dr("BreakPoint2_FactoryName") = ""
							dr("BreakPoint2_Count") = .Bp2Count
							dr("BreakPoint2_Label") = PULISCI_STRINGA_PER_XML(.riga(4).VarName)
							dr("BreakPoint2_MinEdit") = FORMATTA_VALORE(.riga(4).MinEdit, FormatOrMax(useMax, .riga(4).Format))
							dr("BreakPoint2_MaxEdit") = FORMATTA_VALORE(.riga(4).MaxEdit, FormatOrMax(useMax, .riga(4).Format))
							dr("BreakPoint2_Unit") = PULISCI_STRINGA_PER_XML(.riga(4).Unita)

							' Axes are not equi-spaced, so they come from memory, either from this
							' object or from shared objects.
							If Not .Equispaziato Then
								If Not .ThreeD_type Then
									' Without the leading cell, the axes start at byte_inizio.
									AssoluteStart = 0
									' Inclusive range from byte_inizio, since AssoluteStart is 0
									' here.
									If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
										If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte, .byte_inizio.QByte + AssoluteStart + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
									End If

									' Both axis branches test the same ArrayConAssiCondivisi flag.
									' Either both axes come from other objects and the grid starts
									' at byte_inizio, or both are stored ahead of the grid.
									If .ArrayConAssiCondivisi Then
										Dim ss As OggettoDescrittoreClassFromDatabase

										ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_Index)

										' The count written is the shared object's Bp1Count,
										' replacing this object's count set earlier.
										dr("BreakPoint1_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_FactoryName)
										dr("BreakPoint1_Count") = ss.Bp1Count
										dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
										dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
										dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
										dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

										For j = 0 To ss.Bp1Count - 1

											' AssoluteStart is 0 on this path, so shared column
											' breakpoints are elements ss.byte_inizio + j.
											Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(ss.byte_inizio.QByte + j + AssoluteStart)
											delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
											TestoValore(0, j + 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
											TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

										Next

									Else

										' Column breakpoints are stored first, one element each
										' from byte_inizio.
										For j = 0 To .Bp1Count - 1

											Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j + AssoluteStart)
											delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

											TestoValore(0, j + 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format))
											TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

										Next
										' Skips the column axis so the row axis is read next.
										AssoluteStart = AssoluteStart + .Bp1Count

									End If

									' The second axis uses Bp2SharedAxes_Index. The shared
									' object's own Bp1Count and riga(3) describe it.
									If .ArrayConAssiCondivisi Then
										Dim ss As OggettoDescrittoreClassFromDatabase

										ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2SharedAxes_Index)

										dr("BreakPoint2_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2SharedAxes_FactoryName)
										' BreakPoint2_Count takes the shared object's Bp1Count,
										' since that object stores its breakpoints as its first
										' axis.
										dr("BreakPoint2_Count") = ss.Bp1Count
										dr("BreakPoint2_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
										dr("BreakPoint2_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
										dr("BreakPoint2_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
										dr("BreakPoint2_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

										For k = 0 To ss.Bp1Count - 1

											' Shared row breakpoints go into column 0, rows
											' 1..count, scaled with ss's settings.
											Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(ss.byte_inizio.QByte + k + AssoluteStart)
											delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
											TestoValore(k + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
											TestoValoreBin(k + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

										Next

									Else

										' Row breakpoints follow the column breakpoints in memory
										' and are scaled with riga(4).
										For k = 0 To .Bp2Count - 1

											Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + k + AssoluteStart)
											delta = .riga(4).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

											TestoValore(k + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(4).Format))
											TestoValoreBin(k + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

										Next
										' After both axes AssoluteStart equals Bp1Count +
										' Bp2Count, where the grid begins. Example: 4 and 3 put
										' the first cell at byte_inizio + 7.
										AssoluteStart = AssoluteStart + .Bp2Count

									End If

								Else

									' One extra cell sits ahead of the axes, so everything after
									' it shifts by 1.
									AssoluteStart = 1
									If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
										' With AssoluteStart 1 the inclusive end is one byte past
										' the object's length. Example: byte_inizio 100 and length
										' 20 give the range 100..120.
										If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte, .byte_inizio.QByte + AssoluteStart + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
									End If

									If .ThreeD_type Then
										' The leading cell at byte_inizio is scaled with riga(1).
										' delta is then reused by the axis loop below.
										Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte)
										If .ThreeD_type Then
											delta = .riga(1).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
										Else
											delta = -1
										End If
									End If

									' Column axis cells at byte_inizio + 1 + j.
									For j = 0 To .Bp1Count - 1

										Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j + AssoluteStart)
										delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
										TestoValore(0, j + 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format))
										TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

									Next

									' Moves past the leading cell and the column axis, to 1 +
									' Bp1Count.
									AssoluteStart = AssoluteStart + .Bp1Count

									' Row axis cells follow directly after the column axis.
									For k = 0 To .Bp2Count - 1

										Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + k + AssoluteStart)
										delta = .riga(4).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

										TestoValore(k + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(4).Format))
										TestoValoreBin(k + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

									Next

									' The grid starts at 1 + Bp1Count + Bp2Count. Example: 4 and 3
									' give byte_inizio + 8.
									AssoluteStart = AssoluteStart + .Bp2Count

								End If
							Else

								' Equi-spaced axes are computed rather than stored, so the grid
								' starts at byte_inizio.
								AssoluteStart = 0
								If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
									If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte, .byte_inizio.QByte + AssoluteStart + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
								End If

								With .riga(3)

									' The span between the scaled values of raw 255 and raw 0 is
									' rounded to an integer by CInt before dividing. A span of
									' 63.7 becomes 64, giving a step of 64 / 4 = 16 for Bp1Count
									' 5.
									divisore = CInt(.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False))
									' divido per 256-1

									divisore = divisore / (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count - 1)
									delta = .Scaling.BintoingDouble_X(0, 1, False)

									' ora Delta corrisponde al valore del breakpoint iniziale
									For j = 0 To (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1Count - 1)
										' Column breakpoints go into row 0, starting at the scaled
										' value of raw 0 and rising by divisore.
										TestoValore(0, j + 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .Format))
										TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(.Scaling.Ingtobin_X(delta, 1, False, False), ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim
										delta = delta + divisore
									Next

								End With

								' Same computation for the row axis using riga(4), divided by
								' Bp2Count - 1.
								With .riga(4)

									divisore = CInt(.Scaling.BintoingDouble_X(255, 1, False) - .Scaling.BintoingDouble_X(0, 1, False))
									' divido per 256-1

									divisore = divisore / (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2Count - 1)
									delta = .Scaling.BintoingDouble_X(0, 1, False)

									' ora Delta corrisponde al valore del breakpoint iniziale
									For j = 0 To (ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2Count - 1)
										' Row breakpoints go into column 0, rows 1..Bp2Count.
										TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .Format))
										TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(.Scaling.Ingtobin_X(delta, 1, False, False), ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim
										delta = delta + divisore
									Next

								End With

							End If

							' Shared grid fill for all non-virtual paths. The cell index is
							' byte_inizio + AssoluteStart + (k-1)*Bp1Count + (j-1), and it lands
							' in TestoValore(k, j).
							For k = 1 To .Bp2Count
								For j = 1 To .Bp1Count

									sottotabella = .byte_inizio.QByte + AssoluteStart
									sottotabella = sottotabella + (k - 1) * .Bp1Count
									sottotabella = sottotabella + (j - 1)

									Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(sottotabella)
									delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

									TestoValore(k, j) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
									TestoValoreBin(k, j) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

								Next
							Next
						End If

						' The corner header joins both axis names, such as " Load \ Speed ". It
						' must be set before the emit loop, which takes row 0's header from
						' TestoValore(0, 0).
						rowHeader = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
						TestoValore(0, 0) = rowHeader
						len2 = Len(rowHeader) + 4

						' Grid rows are emitted once per ArrayIndex.
						If ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex = " & CStr(objIndex)).Length = 0 Then

							' k = 0 produces the header line holding the column axis; k =
							' 1..Bp2Count produce one line per row breakpoint.
							For k = 0 To .Bp2Count

								TestoValorePhysSingolo = ""
								RepreesentataioneStringaRowData = ""
								' The row header is the corner header for k = 0 and the row
								' breakpoint text for the other rows.
								rowheader2 = TestoValore(k, 0)

								' Joins the Bp1Count cells of this row with "; ", both formatted
								' and binary.
								For j = 1 To .Bp1Count
									If TestoValorePhysSingolo <> "" Then TestoValorePhysSingolo = TestoValorePhysSingolo & "; "
									TestoValorePhysSingolo = TestoValorePhysSingolo & TestoValore(k, j)
									If RepreesentataioneStringaRowData <> "" Then RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & "; "
									RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & TestoValoreBin(k, j)
								Next

								' Row 0 goes to CalibrationArrayTopRow and the others to
								' CalibrationArrayDataRow. Both record Index = k so the order can
								' be rebuilt.
								If k = 0 Then
									dr = ds.Tables("CalibrationArrayTopRow").Rows.Add(1)
								Else
									dr = ds.Tables("CalibrationArrayDataRow").Rows.Add(1)
								End If

								dr("ArrayIndex") = objIndex
								dr("Index") = k
								dr("RowHeader") = rowheader2
								dr("Values") = TestoValorePhysSingolo
								dr("BinValues") = RepreesentataioneStringaRowData

							Next
						End If

					' A map whose axes are stored ahead of the grid or taken from other objects.
					' This branch has no virtual or computed axes.
					Case 8, 68

						ReDim TestoValore(.Bp2Count + 1, .Bp1Count + 1)
						ReDim TestoValoreBin(.Bp2Count + 1, .Bp1Count + 1)

						' No leading cell, so the inclusive download range starts at byte_inizio.
						AssoluteStart = 0
						If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
							If CalibrationGridModule.DownloadCalibrationRange(calIndex, .byte_inizio.QByte, .byte_inizio.QByte + AssoluteStart + .lunghezza_in_bytes.QByte - 1, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
						End If

						dr = ds.Tables("CalibrationMaps").Rows.Add(New Object() {1})
						dr("ArrayIndex") = objIndex
						dr("GroupID") = PULISCI_STRINGA_PER_XML(groupId)
						dr("FactoryName") = PULISCI_STRINGA_PER_XML(.FactoryName)
						dr("VarName") = PULISCI_STRINGA_PER_XML(.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
						dr("ASAPName") = PULISCI_STRINGA_PER_XML(.ASAPName)
						dr("Desc") = PULISCI_STRINGA_PER_XML(.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))

						dr("Var_MinEdit") = FORMATTA_VALORE(.riga(2).MinEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_MaxEdit") = FORMATTA_VALORE(.riga(2).MaxEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_Unit") = PULISCI_STRINGA_PER_XML(.riga(2).Unita)
						dr("Var_Signed") = .Signed
						dr("Var_ItemSize") = .BytesSingolaVar

						dr("BreakPoint1_FactoryName") = ""
						dr("BreakPoint1_Count") = .Bp1Count
						dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(.riga(3).VarName)
						dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
						dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
						dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(.riga(3).Unita)

						dr("BreakPoint2_FactoryName") = ""
						dr("BreakPoint2_Count") = .Bp2Count
						dr("BreakPoint2_Label") = PULISCI_STRINGA_PER_XML(.riga(4).VarName)
						dr("BreakPoint2_MinEdit") = FORMATTA_VALORE(.riga(4).MinEdit, FormatOrMax(useMax, .riga(4).Format))
						dr("BreakPoint2_MaxEdit") = FORMATTA_VALORE(.riga(4).MaxEdit, FormatOrMax(useMax, .riga(4).Format))
						dr("BreakPoint2_Unit") = PULISCI_STRINGA_PER_XML(.riga(4).Unita)

						dr("Exportable") = .Exportable
						dr("Notes") = .Notes

						' The column axis comes from the object at Bp1SharedAxes_Index and is read
						' starting at its own byte_inizio.
						If .ArrayConAssiCondivisi Then
							Dim ss As OggettoDescrittoreClassFromDatabase

							ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_Index)

							dr("BreakPoint1_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_FactoryName)
							dr("BreakPoint1_Count") = ss.Bp1Count
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

							For j = 0 To ss.Bp1Count - 1

								' AssoluteStart is 0 here, so this reads elements ss.byte_inizio +
								' j.
								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(ss.byte_inizio.QByte + j + AssoluteStart)
								delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
								TestoValore(0, j + 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
								TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

						Else

							' Own column axis at byte_inizio + j. The formatted text is trimmed
							' before being stored.
							For j = 0 To .Bp1Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + j + AssoluteStart)
								delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

								TestoValore(0, j + 1) = Trim(FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format)))
								TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next
							' Skips the column axis so the row axis is read next.
							AssoluteStart = AssoluteStart + .Bp1Count

						End If

						' The same flag governs both axes, so this branch runs exactly when the
						' one above did.
						If .ArrayConAssiCondivisi Then
							Dim ss As OggettoDescrittoreClassFromDatabase

							ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2SharedAxes_Index)

							dr("BreakPoint2_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2SharedAxes_FactoryName)
							dr("BreakPoint2_Count") = ss.Bp1Count
							dr("BreakPoint2_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
							dr("BreakPoint2_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint2_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint2_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

							' Shared row breakpoints go into column 0 from the object at
							' Bp2SharedAxes_Index.
							For k = 0 To ss.Bp1Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(ss.byte_inizio.QByte + k + AssoluteStart)
								delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
								TestoValore(k + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
								TestoValoreBin(k + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

						Else

							' Own row axis follows the column axis in memory.
							For k = 0 To .Bp2Count - 1

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(.byte_inizio.QByte + k + AssoluteStart)
								delta = .riga(4).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

								' A backslash is appended to each row breakpoint, so a row header
								' reads like "12.5\" in the emitted data rows.
								TestoValore(k + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(4).Format)) & "\"
								TestoValoreBin(k + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next
							' The grid begins after Bp1Count + Bp2Count cells, or at byte_inizio
							' when both axes are shared.
							AssoluteStart = AssoluteStart + .Bp2Count

						End If

						' Row-major grid. Example: Bp1Count 3, both axes own with Bp2Count 2
						' (AssoluteStart 5): cell (k = 2, j = 1) is byte_inizio + 5 + 3 + 0 =
						' byte_inizio + 8.
						For k = 1 To .Bp2Count
							For j = 1 To .Bp1Count

								sottotabella = .byte_inizio.QByte + AssoluteStart
								sottotabella = sottotabella + (k - 1) * .Bp1Count
								sottotabella = sottotabella + (j - 1)

								Value = ApplicationState.Calibrations(calIndex).Calibration_0based_Array(sottotabella)
								delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

								TestoValore(k, j) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
								TestoValoreBin(k, j) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next
						Next

						' The corner header combines both axis names and becomes the RowHeader of
						' row 0.
						rowHeader = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
						TestoValore(0, 0) = rowHeader
						len2 = Len(rowHeader) + 4

						len3 = 1
						len2 = add
						If len2 > .Bp1Count Then len2 = .Bp1Count

						' Emits the Bp2Count + 1 grid rows once per ArrayIndex, as in the 3/63/73
						' branch.
						If ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex = " & CStr(objIndex)).Length = 0 Then

							For k = 0 To .Bp2Count

								TestoValorePhysSingolo = ""
								RepreesentataioneStringaRowData = ""
								rowheader2 = TestoValore(k, 0)

								For j = 1 To .Bp1Count
									If TestoValorePhysSingolo <> "" Then TestoValorePhysSingolo = TestoValorePhysSingolo & "; "
									TestoValorePhysSingolo = TestoValorePhysSingolo & TestoValore(k, j)
									If RepreesentataioneStringaRowData <> "" Then RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & "; "
									RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & TestoValoreBin(k, j)
								Next

								If k = 0 Then
									dr = ds.Tables("CalibrationArrayTopRow").Rows.Add(1)
								Else
									dr = ds.Tables("CalibrationArrayDataRow").Rows.Add(1)
								End If

								dr("ArrayIndex") = objIndex
								dr("Index") = k
								dr("RowHeader") = rowheader2
								dr("Values") = TestoValorePhysSingolo
								dr("BinValues") = RepreesentataioneStringaRowData

							Next
						End If

					' A curve whose cells are fetched through ReadValueFromBytes. The values are
					' addressed with a fixed stride of 2 bytes per cell.
					Case 4, 64, 74

						ReDim TestoValore(.Bp1Count, 1)
						ReDim TestoValoreBin(.Bp1Count, 1)

						If .BpVirtuali Then
							rowHeader = " # "
						Else
							rowHeader = " " & Trim(.riga(3).VarName) & " "
						End If

						TestoValore(0, 0) = Trim(rowHeader)

						If (Len(rowHeader) + 4) > lowerbound Then lowerbound = Len(rowHeader) + 4

						rowheader2 = " " & Trim(.riga(2).VarName) & " "
						TestoValore(0, 1) = Trim(rowheader2)

						If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
							' The download range here runs from byte_inizio to byte_inizio +
							' lunghezza_in_bytes, without subtracting 1.
							InizioDownload = .byte_inizio.QByte
							AssoluteEnd = .byte_inizio.QByte + .lunghezza_in_bytes.QByte
							If CalibrationGridModule.DownloadCalibrationRange(calIndex, InizioDownload, AssoluteEnd, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
						End If

						' The CalibrationCurves row is fully described before the axis and values
						' are decoded.
						dr = ds.Tables("CalibrationCurves").Rows.Add(New Object() {1})
						dr("ArrayIndex") = objIndex
						dr("GroupID") = PULISCI_STRINGA_PER_XML(groupId)
						dr("FactoryName") = PULISCI_STRINGA_PER_XML(.FactoryName)
						dr("VarName") = PULISCI_STRINGA_PER_XML(.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
						dr("ASAPName") = PULISCI_STRINGA_PER_XML(.ASAPName)
						dr("Desc") = PULISCI_STRINGA_PER_XML(.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))

						dr("Var_MinEdit") = FORMATTA_VALORE(.riga(2).MinEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_MaxEdit") = FORMATTA_VALORE(.riga(2).MaxEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_Unit") = PULISCI_STRINGA_PER_XML(.riga(2).Unita)
						dr("Var_Signed") = .Signed
						dr("Var_ItemSize") = .BytesSingolaVar
						dr("Exportable") = .Exportable
						dr("Notes") = PULISCI_STRINGA_PER_XML(.Notes)

						' Shared axis: metadata and breakpoints come from the object at
						' Bp1SharedAxes_Index.
						If .ArrayConAssiCondivisi Then
							Dim ss As OggettoDescrittoreClassFromDatabase

							ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_Index)

							dr("BreakPoint1_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_FactoryName)
							dr("BreakPoint1_Count") = ss.Bp1Count
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

							For j = 0 To ss.Bp1Count - 1
								' Shared breakpoint j is fetched at ss.byte_inizio + j *
								' ss.BytesSingolaVar.
								If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ss, ss.byte_inizio.QByte + j * ss.BytesSingolaVar, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

								End If

								delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
								TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
								TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

						Else

							' Own axis: the count is written here; labels and limits depend on
							' BpVirtuali.
							dr("BreakPoint1_Count") = .Bp1Count
							If .BpVirtuali Then

								dr("BreakPoint1_FactoryName") = ""
								dr("BreakPoint1_Label") = ""
								dr("BreakPoint1_MinEdit") = ""
								dr("BreakPoint1_MaxEdit") = ""
								dr("BreakPoint1_Unit") = ""

								' Virtual axis labels are positions. With AssoluteStart 0 the
								' values start at byte_inizio.
								For j = 0 To .Bp1Count - 1
									TestoValore(j + 1, 0) = CStr(j + 1)
									TestoValoreBin(j + 1, 0) = CStr(j + 1)
								Next
								AssoluteStart = 0

							Else
								dr("BreakPoint1_FactoryName") = ""
								dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(.riga(3).VarName)
								dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
								dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
								dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(.riga(3).Unita)

								For j = 0 To .Bp1Count - 1
									' Own breakpoint j is fetched at byte_inizio + j *
									' BytesSingolaVar.
									If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), .byte_inizio.QByte + j * .BytesSingolaVar, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

									End If

									delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
									TestoValore(j + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format))
									TestoValoreBin(j + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

								Next
								' Values follow the axis. The offset is counted in cells and
								' doubled when read below.
								AssoluteStart = .Bp1Count

							End If

						End If

						' Value k is fetched at byte_inizio + (k + AssoluteStart) * 2. Example:
						' own axis of 4 points makes value 0 start at byte_inizio + 8. Shared or
						' virtual axes leave AssoluteStart at 0.
						For k = 0 To .Bp1Count - 1

							' When ReadValueFromBytes returns False, the value cell is left blank
							' in both grids and the loop moves on to the next cell.
							If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), .byte_inizio.QByte + (k + AssoluteStart) * 2, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then
								TestoValore(k + 1, 1) = ""
								TestoValoreBin(k + 1, 1) = ""
								Continue For

							End If

							delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
							TestoValore(k + 1, 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
							TestoValoreBin(k + 1, 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

						Next

						TestoValorePhysTop = ""
						RepreesentataioneStringaTopRow = ""

						TestoValorePhysSingolo = ""
						RepreesentataioneStringaRowData = ""

						' Joins the axis column into the top row and the value column into the
						' data row, as in the other curve branches.
						For j = 0 To .Bp1Count - 1

							If RepreesentataioneStringaRowData <> "" Then RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & "; "
							RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & TestoValoreBin(j + 1, 0)

							If RepreesentataioneStringaTopRow <> "" Then RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & "; "
							RepreesentataioneStringaTopRow = RepreesentataioneStringaTopRow & TestoValoreBin(j + 1, 1)

							If TestoValorePhysSingolo <> "" Then TestoValorePhysSingolo = TestoValorePhysSingolo & "; "
							TestoValorePhysSingolo = TestoValorePhysSingolo & TestoValore(j + 1, 0)

							If TestoValorePhysTop <> "" Then TestoValorePhysTop = TestoValorePhysTop & "; "
							TestoValorePhysTop = TestoValorePhysTop & TestoValore(j + 1, 1)

						Next

						' Adds the top and data rows once per ArrayIndex.
						If ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex = " & CStr(objIndex)).Length = 0 Then

							dr = ds.Tables("CalibrationArrayTopRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							dr("RowHeader") = rowHeader
							dr("Values") = TestoValorePhysSingolo
							dr("BinValues") = RepreesentataioneStringaRowData

							dr = ds.Tables("CalibrationArrayDataRow").Rows.Add(1)
							dr("ArrayIndex") = objIndex
							dr("Index") = 0
							dr("RowHeader") = rowheader2
							dr("Values") = TestoValorePhysTop
							dr("BinValues") = RepreesentataioneStringaTopRow

						End If

					' A map whose cells are fetched through ReadValueFromBytes with a 2-byte
					' stride. Axes are virtual, stored, or shared.
					Case 5, 65, 75

						ReDim TestoValore(.Bp2Count + 1, .Bp1Count + 1)
						ReDim TestoValoreBin(.Bp2Count + 1, .Bp1Count + 1)

						' Download range from byte_inizio to byte_inizio + lunghezza_in_bytes,
						' since no offset applies yet.
						AssoluteStart = 0 ' nessuno spostamento
						If ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.TabelType = 1 And Not .GiaLetto Then
							InizioDownload = .byte_inizio.QByte + AssoluteStart
							AssoluteEnd = .byte_inizio.QByte + (AssoluteStart + .lunghezza_in_bytes.QByte)
							If CalibrationGridModule.DownloadCalibrationRange(calIndex, InizioDownload, AssoluteEnd, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then .GiaLetto = True
						End If

						dr = ds.Tables("CalibrationMaps").Rows.Add(New Object() {1})
						dr("ArrayIndex") = objIndex
						dr("GroupID") = PULISCI_STRINGA_PER_XML(groupId)
						dr("FactoryName") = PULISCI_STRINGA_PER_XML(.FactoryName)
						dr("VarName") = PULISCI_STRINGA_PER_XML(.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
						dr("ASAPName") = PULISCI_STRINGA_PER_XML(.ASAPName)
						dr("Desc") = PULISCI_STRINGA_PER_XML(.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))

						dr("Var_MinEdit") = FORMATTA_VALORE(.riga(2).MinEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_MaxEdit") = FORMATTA_VALORE(.riga(2).MaxEdit, FormatOrMax(useMax, .riga(2).Format))
						dr("Var_Unit") = PULISCI_STRINGA_PER_XML(.riga(2).Unita)
						dr("Var_Signed") = .Signed
						dr("Var_ItemSize") = .BytesSingolaVar

						' Counts are written first; the shared-axis branches may replace them with
						' the shared objects' counts.
						dr("BreakPoint1_Count") = .Bp1Count
						dr("BreakPoint2_Count") = .Bp2Count

						' Virtual axes leave every breakpoint description blank.
						If .BpVirtuali Then
							dr("BreakPoint1_FactoryName") = ""
							dr("BreakPoint1_Label") = ""
							dr("BreakPoint1_MinEdit") = ""
							dr("BreakPoint1_MaxEdit") = ""
							dr("BreakPoint1_Unit") = ""
							dr("BreakPoint2_FactoryName") = ""
							dr("BreakPoint2_Label") = ""
							dr("BreakPoint2_MinEdit") = ""
							dr("BreakPoint2_MaxEdit") = ""
							dr("BreakPoint2_Unit") = ""

						Else

							dr("BreakPoint1_FactoryName") = ""
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(.riga(3).VarName)
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(.riga(3).Unita)

							dr("BreakPoint2_FactoryName") = ""
							dr("BreakPoint2_Label") = PULISCI_STRINGA_PER_XML(.riga(4).VarName)
							dr("BreakPoint2_MinEdit") = FORMATTA_VALORE(.riga(4).MinEdit, FormatOrMax(useMax, .riga(4).Format))
							dr("BreakPoint2_MaxEdit") = FORMATTA_VALORE(.riga(4).MaxEdit, FormatOrMax(useMax, .riga(4).Format))
							dr("BreakPoint2_Unit") = PULISCI_STRINGA_PER_XML(.riga(4).Unita)

						End If

						dr("Exportable") = .Exportable
						dr("Notes") = .Notes

						' Shared column axis from Bp1SharedAxes_Index, read at the shared object's
						' own start and item size.
						If .ArrayConAssiCondivisi Then
							Dim ss As OggettoDescrittoreClassFromDatabase

							ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_Index)

							dr("BreakPoint1_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp1SharedAxes_FactoryName)
							dr("BreakPoint1_Count") = ss.Bp1Count
							dr("BreakPoint1_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
							dr("BreakPoint1_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint1_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

							For j = 0 To ss.Bp1Count - 1
								If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ss, ss.byte_inizio.QByte + j * ss.BytesSingolaVar, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

								End If

								delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
								TestoValore(0, j + 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
								TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

						Else

							For j = 0 To .Bp1Count - 1
								' Virtual column labels are positions 1..Bp1Count. The offset is
								' still advanced below but reset before the grid.
								If .BpVirtuali Then
									delta = j + 1
									TestoValore(0, j + 1) = CStr(delta)
									TestoValoreBin(0, j + 1) = CStr(delta)
								Else
									' Stored column breakpoint j is fetched at byte_inizio + (j +
									' AssoluteStart) * 2, with AssoluteStart still 0 here.
									If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), .byte_inizio.QByte + (j + AssoluteStart) * 2, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

									End If

									delta = .riga(3).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
									TestoValore(0, j + 1) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(3).Format))
									TestoValoreBin(0, j + 1) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim
								End If
							Next
							' After the column axis the offset is Bp1Count cells.
							AssoluteStart = AssoluteStart + .Bp1Count

						End If

						' Shared row axis from Bp2SharedAxes_Index; its count replaces
						' BreakPoint2_Count.
						If .ArrayConAssiCondivisi Then
							Dim ss As OggettoDescrittoreClassFromDatabase

							ss = ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2SharedAxes_Index)

							dr("BreakPoint2_FactoryName") = PULISCI_STRINGA_PER_XML(ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex).Bp2SharedAxes_FactoryName)
							dr("BreakPoint2_Count") = ss.Bp1Count
							dr("BreakPoint2_Label") = PULISCI_STRINGA_PER_XML(ss.riga(3).VarName)
							dr("BreakPoint2_MinEdit") = FORMATTA_VALORE(ss.riga(3).MinEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint2_MaxEdit") = FORMATTA_VALORE(ss.riga(3).MaxEdit, FormatOrMax(useMax, .riga(3).Format))
							dr("BreakPoint2_Unit") = PULISCI_STRINGA_PER_XML(ss.riga(3).Unita)

							For k = 0 To ss.Bp1Count - 1
								If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ss, ss.byte_inizio.QByte + k * ss.BytesSingolaVar, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

								End If

								delta = ss.riga(3).Scaling.BintoingDouble_X(Value, ss.BytesSingolaVar, ss.Signed)
								TestoValore(k + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, ss.riga(3).Format))
								TestoValoreBin(k + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next

						Else

							' Row breakpoints are positions when virtual. Otherwise they follow
							' the column axis in 2-byte cells and are scaled with riga(4).
							For k = 0 To .Bp2Count - 1
								If .BpVirtuali Then
									delta = k + 1
									TestoValore(k + 1, 0) = CStr(delta)
									TestoValoreBin(k + 1, 0) = CStr(delta)
								Else
									If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), .byte_inizio.QByte + (k + AssoluteStart) * 2, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

									End If

									delta = .riga(4).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)
									TestoValore(k + 1, 0) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(4).Format))
									TestoValoreBin(k + 1, 0) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim
								End If
							Next
							' Both own axes are skipped: the offset becomes Bp1Count + Bp2Count.
							AssoluteStart = AssoluteStart + .Bp2Count

						End If

						' Virtual axes occupy no memory even though their counts were added above,
						' so the grid restarts at byte_inizio.
						If .BpVirtuali Then AssoluteStart = 0

						For j = 1 To .Bp2Count
							For k = 1 To .Bp1Count

								' The cell index excludes byte_inizio, which is added when
								' fetching. Example: Bp1Count 3 and Bp2Count 2 with own axes give
								' AssoluteStart 5, so cell (j = 2, k = 1) is index 8, read at
								' byte_inizio + 16.
								sottotabella = AssoluteStart
								sottotabella = sottotabella + (j - 1) * .Bp1Count
								sottotabella = sottotabella + (k - 1)

								If Not CalibrationGridModule.ReadValueFromBytes(calIndex, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex), .byte_inizio.QByte + sottotabella * 2, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, Value, ReadAlwaysFromPC) Then

								End If

								delta = .riga(2).Scaling.BintoingDouble_X(Value, .BytesSingolaVar, .Signed)

								TestoValore(j, k) = FORMATTA_VALORE(delta, FormatOrMax(useMax, .riga(2).Format))
								TestoValoreBin(j, k) = EvneZa.SegnaBinario(Value, ApplicationState.Calibrations(calIndex).OGGETTI_ARRAY(objIndex)).ToString.Trim

							Next
						Next

						' Virtual axes get the corner header " #\# " instead of the axis names.
						If .BpVirtuali Then
							rowHeader = " #\# "
						Else
							rowHeader = " " & Trim(.riga(4).VarName) & " \ " & Trim(.riga(3).VarName) & " "
						End If

						TestoValore(0, 0) = rowHeader
						len2 = Len(rowHeader) + 4

						len3 = 1
						len2 = add
						If len2 > .Bp1Count Then len2 = .Bp1Count

						' Emits the top row and one data row per row breakpoint, once per
						' ArrayIndex.
						If ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex = " & CStr(objIndex)).Length = 0 Then

							' k = 0 emits the column axis under the corner header; k ≥ 1 emits
							' grid row k under its row breakpoint.
							For k = 0 To .Bp2Count

								TestoValorePhysSingolo = ""
								RepreesentataioneStringaRowData = ""
								rowheader2 = TestoValore(k, 0)

								For j = 1 To .Bp1Count
									If TestoValorePhysSingolo <> "" Then TestoValorePhysSingolo = TestoValorePhysSingolo & "; "
									TestoValorePhysSingolo = TestoValorePhysSingolo & TestoValore(k, j)
									If RepreesentataioneStringaRowData <> "" Then RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & "; "
									RepreesentataioneStringaRowData = RepreesentataioneStringaRowData & TestoValoreBin(k, j)
								Next

								If k = 0 Then
									dr = ds.Tables("CalibrationArrayTopRow").Rows.Add(1)
								Else
									dr = ds.Tables("CalibrationArrayDataRow").Rows.Add(1)
								End If

								dr("ArrayIndex") = objIndex
								dr("Index") = k
								dr("RowHeader") = rowheader2
								dr("Values") = TestoValorePhysSingolo
								dr("BinValues") = RepreesentataioneStringaRowData

							Next
						End If

					' These codes match a case with no statements, so for them, as for any
					' unlisted tipo, nothing is downloaded or added to ds.
					Case 6

					Case 66

					Case 69

					Case 70

					Case 71

				End Select

			End With

		End Sub

	End Module
End Namespace
