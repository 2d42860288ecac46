' Turns each calibration object of ApplicationState.Calibrations into report output.
' AppendObjectLine appends plain-text lines to the module's Headers array, while AppendObjectRow
' adds rows to the "CalibrationValues" table of a DataSet or hands table-like objects to
' FillCalibrationTables. Both build the same composite label from the selected name columns,
' filter it against up to three search terms, and then branch on the object's tipo code. GrowLines
' extends Headers by one slot and returns the new index through IndArr, which each append writes
' into straight away. ComputeMaxLineLength then scans Headers to set MaxLineLength, so it only
' reflects lines appended before it is called.
Imports App.State
Imports GallaNor
Imports LandaVik

Namespace CalibrationExport
Partial Module CalibrationReportWriter

    ''' <summary>
    ''' Writes the text-report lines for object i of calibration j into Headers, advancing IndArr by
    ''' one for each line. Lines are written only when the object's label passes the ColonneOpz
    ''' filter and the column flag matching its tipo is set. resp receives the ReadBufferAsText
    ''' result only for tipo 6 and is left unchanged otherwise.
    ''' </summary>
    Sub AppendObjectLine(ByVal j As Integer, ByVal i As Integer, ByVal ColonneOpz() As String, ByVal ColonneDesc As Boolean, ByVal ColonneDispID As Boolean, ByVal ColonneFacName As Boolean, ByVal ColonneMinMax As Boolean, ByVal ColonneValore As Boolean, ByVal ColonneMin As Boolean, ByVal ColonneMax As Boolean, ByRef resp As Boolean, ByRef ValoreOutAscii As String, ByRef StrReadPercorso As String, ByRef ValoreOutBin As String, ByRef IndArr As Integer, ByVal l_productname As Integer, ByVal TestoIntestazione As String, ByRef CurrItemUse As Boolean, ByRef ExpText As Boolean)

        ' Four bytes are needed because BitConverter.ToUInt32 below reads four bytes starting at
        ' index 0, so the read routine must be able to fill all of them.
        Dim DP_B() As Byte = New Byte(3) {}
        Dim Tempbyte As Byte
        Dim Tempulong As ULong
        Dim ValoreNumLetto As Double

        Dim cal_obj As OggettoDescrittoreClassFromDatabase

        ' Every later step reads this object's fields, so the exported values all describe object
        ' i of calibration j.
        cal_obj = ApplicationState.Calibrations(j).OGGETTI_ARRAY(i)

        ' The label starts empty so that the first selected column is added with no separator in
        ' front of it.
        Dim strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO As String = ""

        ' The columns are always appended in the order FactoryName, display identifier,
        ' description. For example, with FactoryName "A" and description "B" selected, the label
        ' becomes "A", then the separator, then "B".
        If ColonneFacName Then
            If strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO <> "" Then
                strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & _separator
            End If
            strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & cal_obj.FactoryName
        End If

        If ColonneDispID Then
            If strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO <> "" Then
                strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & _separator
            End If
            ' The language-dependent arrays are indexed with LanguageIndex + 1, so they are read
            ' one position above the language index.
            strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & cal_obj.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
        End If

        If ColonneDesc Then
            If strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO <> "" Then
                strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & _separator
            End If
            strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & cal_obj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
        End If

        ' Each of the three filter terms passes when it is empty or appears in the uppercased
        ' label, and all three must pass. The comparison is binary and the label is uppercased, so
        ' a term containing lowercase letters can never match. ColonneOpz must hold at least three
        ' entries.
        If (Len(ColonneOpz(0)) = 0 Or InStr(UCase(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO), ColonneOpz(0), CompareMethod.Binary) > 0) And
        (Len(ColonneOpz(1)) = 0 Or InStr(UCase(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO), ColonneOpz(1), CompareMethod.Binary) > 0) And
        (Len(ColonneOpz(2)) = 0 Or InStr(UCase(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO), ColonneOpz(2), CompareMethod.Binary) > 0) Then

            ' Tipo 50 and 51 are matched but write nothing, and tipo codes not listed here also
            ' write nothing.
            Select Case cal_obj.tipo
                Case 50, 51
                Case 6
                    If ColonneValore Then
                        ' Appending underscores and cutting with Left fixes the label at exactly
                        ' l_productname characters. For example, with a width of 6, "RPM" becomes
                        ' "RPM___" and "ENGINE_SPEED" becomes "ENGINE", which keeps the value
                        ' column aligned.
                        ValoreOutAscii = Left(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & New String("_"c, l_productname), l_productname) & TestoIntestazione & " "
                        ' The text read from the buffer comes back through StrReadPercorso, and
                        ' its result flag is stored in resp. ValoreOutBin is also filled but is
                        ' not written to this text line.
                        resp = CalibrationGrid2.CalibrationGridModule.ReadBufferAsText(j, cal_obj.byte_inizio.QByte,
                                                          cal_obj.lunghezza_in_bytes.QByte,
                                                          ApplicationState.Calibrations(j).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(j).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue,
                                                            StrReadPercorso, ValoreOutBin, cal_obj.GiaLetto, ExpText)
                        ValoreOutAscii = ValoreOutAscii & StrReadPercorso
                        ' GrowLines must run before the assignment, because it creates the new
                        ' last slot and puts its index in IndArr.
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = ValoreOutAscii
                    End If
                Case 9 'variabile singola
                    If ColonneValore Then
                        ValoreOutAscii = Left(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & New String("_"c, l_productname), l_productname) & TestoIntestazione & " "
                        ' Leggi_1_valore_per_oggetto fills DP_B with the object's raw bytes. It is
                        ' passed the online flag of the session, the device name and the start
                        ' address of the selected table.
                        Call ApplicationState.Calibrations(j).Leggi_1_valore_per_oggetto(CalibrationEditorCore.CalibrationSession.IsOnline, ApplicationState.Calibrations(j).OGGETTI_ARRAY(i), DP_B, ApplicationState.Calibrations(j).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(j).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, ExpText)
                        ' Only the first byte is decoded here, using the object's bit length
                        ' (QBit) and its sign flag.
                        ValoreNumLetto = cal_obj.riga(2).Scaling.Bintoing_edit_bit(DP_B(0), cal_obj.lunghezza_in_bytes.QBit, cal_obj.Signed)
                        ValoreOutAscii = ValoreOutAscii & FORMATTA_VALORE(ValoreNumLetto, CType(cal_obj.riga(2), RigaClass).Format)
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = ValoreOutAscii
                    End If
                Case 1
                    If ColonneValore Then
                        ValoreOutAscii = Left(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & New String("_"c, l_productname), l_productname) & TestoIntestazione & " "
                        Call ApplicationState.Calibrations(j).Leggi_1_valore_per_oggetto(CalibrationEditorCore.CalibrationSession.IsOnline, ApplicationState.Calibrations(j).OGGETTI_ARRAY(i), DP_B, ApplicationState.Calibrations(j).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(j).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, ExpText)
                        ' The four bytes are combined into one unsigned value in the platform's
                        ' byte order, whatever the variable's real width.
                        Tempulong = BitConverter.ToUInt32(DP_B, 0)
                        ' For objects of two or more bytes the full combined value is scaled. For
                        ' a single-byte object the value is first narrowed to a Byte, so only a
                        ' value from 0 to 255 is expected here.
                        If cal_obj.BytesSingolaVar >= 2 Then 'W, DW
                            ValoreNumLetto = cal_obj.riga(2).Scaling.BintoingDouble_X(Tempulong, cal_obj.BytesSingolaVar, cal_obj.Signed)
                        Else 'B
                            Tempbyte = CByte(Tempulong)
                            ValoreNumLetto = cal_obj.riga(2).Scaling.BintoingDouble_X(Tempbyte, cal_obj.BytesSingolaVar, cal_obj.Signed)
                        End If
                        ValoreOutAscii = ValoreOutAscii & FORMATTA_VALORE(ValoreNumLetto, CType(cal_obj.riga(2), RigaClass).Format)
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = ValoreOutAscii
                    End If

                ' These tipo codes are not read from the buffer. Their value comes from the
                ' calibration's limiticalcolati array, indexed by the tipo code itself.
                Case 12, 13, 14, 15, 16, 17, 18, 19, 20,
                    22, 23, 24, 25, 26, 27, 28, 29, 30
                    If ColonneMinMax Then
                        ValoreOutAscii = Left(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & New String("_"c, l_productname), l_productname) & TestoIntestazione & " "
                        ValoreNumLetto = ApplicationState.Calibrations(j).limiticalcolati(cal_obj.tipo)
                        ValoreOutAscii = ValoreOutAscii & FORMATTA_VALORE(ValoreNumLetto, CType(cal_obj.riga(2), RigaClass).Format)
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = ValoreOutAscii
                    End If
                ' This group and the next write the same block when ColonneMin is set: a blank
                ' line, the label, a blank line, and then the table lines from BuildTableLines.
                Case 60, 61
                    If ColonneMin Then
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = " "
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = " "
                        ' BuildTableLines receives Headers and IndArr by position, so it keeps
                        ' appending after the lines just written.
                        BuildTableLines(j, i, TestoIntestazione, CalibrationReportWriter.Headers, IndArr, CurrItemUse)
                    End If
                Case 2, 4, 7, 62, 64, 67, 72, 74
                    If ColonneMin Then
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = " "
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = " "
                        BuildTableLines(j, i, TestoIntestazione, CalibrationReportWriter.Headers, IndArr, CurrItemUse)
                    End If
                ' This group is gated by ColonneMax instead of ColonneMin. For ThreeD_type objects
                ' the label line also carries the VarName of riga(1) and a point value formatted
                ' with riga(1)'s format.
                Case 3, 5, 8, 63, 65, 68, 73, 75
                    If ColonneMax Then
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = " "

                        If cal_obj.ThreeD_type Then
                            CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                            CalibrationReportWriter.Headers(IndArr) = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & " - " & CType(cal_obj.riga(1), RigaClass).VarName & " :" & FORMATTA_VALORE(CalibrationViewHelper.StripChartHelper.ReadPointValue(j, i), CType(cal_obj.riga(1), RigaClass).Format)
                        Else
                            CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                            CalibrationReportWriter.Headers(IndArr) = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO
                        End If
                        CalibrationReportWriter.GrowLines(IndArr, CalibrationReportWriter.Headers)
                        CalibrationReportWriter.Headers(IndArr) = " "

                        BuildTableLines(j, i, TestoIntestazione, CalibrationReportWriter.Headers, IndArr, CurrItemUse)
                    End If
            End Select

        End If


        ' This clears only the local reference; the object in OGGETTI_ARRAY is unaffected.
        cal_obj = Nothing

    End Sub

    ''' <summary>
    ''' Returns "MAX" in place of the given format whenever the flag is set. Callers pass
    ''' ColonneKill here, so FORMATTA_VALORE then receives "MAX" as its format string.
    ''' </summary>
    Public Function FormatOrMax(ByVal EsclusioneManuale As Boolean, ByVal format As String) As String

        If EsclusioneManuale = True Then
            Return "MAX"
        Else
            Return format
        End If


    End Function


    ''' <summary>
    ''' Adds the DataSet rows for object i of calibration j, using the same label building and
    ''' filtering as AppendObjectLine. Each value object adds one row to "CalibrationValues", while
    ''' table objects are passed to FillCalibrationTables. readerror is set only for tipo 6.
    ''' </summary>
    Sub AppendObjectRow(ByVal ds As DataSet, ByVal j As Integer, ByVal i As Integer, ByVal CurrentItemUse As String, ByVal ColonneOpz() As String, ByVal ColonneDesc As Boolean, ByVal ColonneDispID As Boolean, ByVal ColonneFacName As Boolean, ByVal ColonneMinMax As Boolean, ByVal ColonneValore As Boolean, ByVal ColonneMin As Boolean, ByVal ColonneMax As Boolean, ByRef readerror As Boolean, ByRef esclusione12v As Boolean, ByVal ColonneKill As Boolean)

        Dim DP_B() As Byte = New Byte(3) {}
        Dim Tempbyte As Byte
        Dim Tempulong As ULong
        Dim ValoreNumLetto As Double

        ' Both outputs start empty, so a tipo 6 row keeps empty text if the read routine does not
        ' fill them.
        Dim StrReadPercorso As String = ""
        Dim ValoreOutBin As String = ""

        Dim cal_obj As OggettoDescrittoreClassFromDatabase

        cal_obj = ApplicationState.Calibrations(j).OGGETTI_ARRAY(i)

        Dim strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO As String = ""

        If ColonneFacName Then
            If strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO <> "" Then
                strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & _separator
            End If
            strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & cal_obj.FactoryName
        End If

        If ColonneDispID Then
            If strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO <> "" Then
                strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & _separator
            End If
            strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & cal_obj.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
        End If

        If ColonneDesc Then
            If strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO <> "" Then
                strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & _separator
            End If
            strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO = strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO & cal_obj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
        End If

        If (Len(ColonneOpz(0)) = 0 Or InStr(UCase(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO), ColonneOpz(0), CompareMethod.Binary) > 0) And
        (Len(ColonneOpz(1)) = 0 Or InStr(UCase(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO), ColonneOpz(1), CompareMethod.Binary) > 0) And
        (Len(ColonneOpz(2)) = 0 Or InStr(UCase(strDISPLAY_IDENTIFIER_OGGETTO_COMPOSITO), ColonneOpz(2), CompareMethod.Binary) > 0) Then

            Select Case cal_obj.tipo
                Case 50, 51
                Case 6
                    If ColonneValore Then
                        ' Rows.Add with one value puts 1 in the table's first column and leaves
                        ' the others at their defaults. The row is already in the table before the
                        ' following fields are assigned.
                        Dim myNewRow As DataRow = ds.Tables("CalibrationValues").Rows.Add(New Object() {1})
                        ' Text fields go through PULISCI_STRINGA_PER_XML before storage, while
                        ' booleans, sizes and the binary value are stored without it.
                        myNewRow("GroupID") = PULISCI_STRINGA_PER_XML(CurrentItemUse)
                        myNewRow("FactoryName") = PULISCI_STRINGA_PER_XML(cal_obj.FactoryName)
                        myNewRow("VarName") = PULISCI_STRINGA_PER_XML(cal_obj.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
                        myNewRow("ASAPName") = PULISCI_STRINGA_PER_XML(cal_obj.ASAPName)
                        myNewRow("Desc") = PULISCI_STRINGA_PER_XML(cal_obj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))
                        ' Tipo 6 rows carry no limits, unit or scaling, Var_Signed is fixed to
                        ' False, and Var_ItemSize is never set.
                        myNewRow("Var_MinEdit") = ""
                        myNewRow("Var_Value") = ""
                        myNewRow("Var_BinValue") = ""
                        myNewRow("Var_MaxEdit") = ""
                        myNewRow("Var_Unit") = ""
                        myNewRow("Var_Scaling") = ""
                        myNewRow("Var_Signed") = False
                        myNewRow("Exportable") = cal_obj.Exportable
                        myNewRow("Notes") = PULISCI_STRINGA_PER_XML(cal_obj.Notes)
                        ' The text output is reset before the read, so the row holds only text
                        ' produced by this call.
                        StrReadPercorso = ""
                        ' The result flag of the read is stored in readerror, and esclusione12v is
                        ' passed on as the final argument.
                        readerror = CalibrationGrid2.CalibrationGridModule.ReadBufferAsText(j, cal_obj.byte_inizio.QByte,
                                                          cal_obj.lunghezza_in_bytes.QByte,
                                                          ApplicationState.Calibrations(j).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(j).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue,
                                                            StrReadPercorso, ValoreOutBin, cal_obj.GiaLetto, esclusione12v)
                        myNewRow("Var_Value") = PULISCI_STRINGA_PER_XML(StrReadPercorso)
                        myNewRow("Var_BinValue") = ValoreOutBin
                    End If
                Case 9 'variabile singola
                    If ColonneValore Then
                        Dim myNewRow As DataRow = ds.Tables("CalibrationValues").Rows.Add(New Object() {1})
                        myNewRow("GroupID") = PULISCI_STRINGA_PER_XML(CurrentItemUse)
                        myNewRow("FactoryName") = PULISCI_STRINGA_PER_XML(cal_obj.FactoryName)
                        myNewRow("VarName") = PULISCI_STRINGA_PER_XML(cal_obj.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
                        myNewRow("ASAPName") = PULISCI_STRINGA_PER_XML(cal_obj.ASAPName)
                        myNewRow("Desc") = PULISCI_STRINGA_PER_XML(cal_obj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))
                        ' For tipo 9 the limits use the plain riga(2) format, while the value
                        ' below goes through FormatOrMax. When ColonneKill is set, only the value
                        ' is formatted with "MAX".
                        myNewRow("Var_MinEdit") = Trim(FORMATTA_VALORE(CType(cal_obj.riga(2), RigaClass).MinEdit, CType(cal_obj.riga(2), RigaClass).Format))
                        myNewRow("Var_Value") = ""
                        myNewRow("Var_BinValue") = ""
                        myNewRow("Var_MaxEdit") = Trim(FORMATTA_VALORE(CType(cal_obj.riga(2), RigaClass).MaxEdit, CType(cal_obj.riga(2), RigaClass).Format))
                        myNewRow("Var_Unit") = PULISCI_STRINGA_PER_XML(CType(cal_obj.riga(2), RigaClass).Unita)
                        myNewRow("Var_Scaling") = cal_obj.riga(2).Scaling.Show("", "; ")
                        myNewRow("Var_Signed") = cal_obj.Signed
                        myNewRow("Var_ItemSize") = cal_obj.BytesSingolaVar
                        myNewRow("Exportable") = cal_obj.Exportable
                        myNewRow("Notes") = PULISCI_STRINGA_PER_XML(cal_obj.Notes)
                        ' This is the same read as in AppendObjectLine, except that esclusione12v
                        ' is passed as the final argument instead of ExpText.
                        Call ApplicationState.Calibrations(j).Leggi_1_valore_per_oggetto(CalibrationEditorCore.CalibrationSession.IsOnline, ApplicationState.Calibrations(j).OGGETTI_ARRAY(i), DP_B, ApplicationState.Calibrations(j).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(j).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, esclusione12v)
                        ValoreNumLetto = cal_obj.riga(2).Scaling.Bintoing_edit_bit(DP_B(0), cal_obj.lunghezza_in_bytes.QBit, cal_obj.Signed)
                        myNewRow("Var_Value") = FORMATTA_VALORE(ValoreNumLetto, FormatOrMax(ColonneKill, CType(cal_obj.riga(2), RigaClass).Format))
                        ' The raw first byte is stored as it is, next to the scaled value.
                        myNewRow("Var_BinValue") = DP_B(0)

                    End If
                Case 1
                    If ColonneValore Then
                        Dim myNewRow As DataRow = ds.Tables("CalibrationValues").Rows.Add(New Object() {1})
                        myNewRow("GroupID") = PULISCI_STRINGA_PER_XML(CurrentItemUse)
                        myNewRow("FactoryName") = PULISCI_STRINGA_PER_XML(cal_obj.FactoryName)
                        myNewRow("VarName") = PULISCI_STRINGA_PER_XML(cal_obj.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1))
                        myNewRow("ASAPName") = PULISCI_STRINGA_PER_XML(cal_obj.ASAPName)
                        myNewRow("Desc") = PULISCI_STRINGA_PER_XML(cal_obj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1))
                        ' Unlike tipo 9, tipo 1 applies FormatOrMax to the limits as well as to
                        ' the value.
                        myNewRow("Var_MinEdit") = Trim(FORMATTA_VALORE(CType(cal_obj.riga(2), RigaClass).MinEdit, FormatOrMax(ColonneKill, CType(cal_obj.riga(2), RigaClass).Format)))
                        myNewRow("Var_Value") = ""
                        myNewRow("Var_BinValue") = ""
                        myNewRow("Var_MaxEdit") = Trim(FORMATTA_VALORE(CType(cal_obj.riga(2), RigaClass).MaxEdit, FormatOrMax(ColonneKill, CType(cal_obj.riga(2), RigaClass).Format)))
                        myNewRow("Var_Unit") = PULISCI_STRINGA_PER_XML(CType(cal_obj.riga(2), RigaClass).Unita)
                        myNewRow("Var_Scaling") = cal_obj.riga(2).Scaling.Show("", "; ")
                        myNewRow("Var_Signed") = cal_obj.Signed
                        myNewRow("Var_ItemSize") = cal_obj.BytesSingolaVar
                        myNewRow("Exportable") = cal_obj.Exportable
                        myNewRow("Notes") = PULISCI_STRINGA_PER_XML(cal_obj.Notes)

                        Call ApplicationState.Calibrations(j).Leggi_1_valore_per_oggetto(CalibrationEditorCore.CalibrationSession.IsOnline, ApplicationState.Calibrations(j).OGGETTI_ARRAY(i), DP_B, ApplicationState.Calibrations(j).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(j).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, esclusione12v)
                        ' The combined unsigned value is used twice: it is scaled for Var_Value
                        ' and written in full for Var_BinValue.
                        Tempulong = BitConverter.ToUInt32(DP_B, 0)
                        If cal_obj.BytesSingolaVar >= 2 Then 'W, DW
                            ValoreNumLetto = cal_obj.riga(2).Scaling.BintoingDouble_X(Tempulong, cal_obj.BytesSingolaVar, cal_obj.Signed)
                        Else 'B
                            Tempbyte = CByte(Tempulong)
                            ValoreNumLetto = cal_obj.riga(2).Scaling.BintoingDouble_X(Tempbyte, cal_obj.BytesSingolaVar, cal_obj.Signed)
                        End If

                        myNewRow("Var_Value") = FORMATTA_VALORE(ValoreNumLetto, FormatOrMax(ColonneKill, CType(cal_obj.riga(2), RigaClass).Format))
                        ' The full combined integer is written as decimal text. For example, bytes
                        ' 0x10, 0x27, 0, 0 on a little-endian platform give 10000.
                        myNewRow("Var_BinValue") = Tempulong.ToString

                    End If

                ' Table objects are filled by FillCalibrationTables, which receives ColonneKill so
                ' it can apply the same "MAX" format choice.
                Case 60, 61
                    If ColonneMin Then
                        FillCalibrationTables(ds, j, i, CurrentItemUse, ColonneKill)
                    End If
                Case 2, 4, 7, 62, 64, 67, 72, 74
                    If ColonneMin Then
                        FillCalibrationTables(ds, j, i, CurrentItemUse, ColonneKill)
                    End If
                Case 3, 5, 8, 63, 65, 68, 73, 75
                    If ColonneMax Then
                        FillCalibrationTables(ds, j, i, CurrentItemUse, ColonneKill)
                    End If
                ' These codes add no row. Tipo 12 to 30, which AppendObjectLine writes as limit
                ' lines, also have no case here and add nothing to the DataSet.
                Case 52, 53, 54, 55, 56, 57, 58, 59, 66, 69, 70, 71

            End Select

        End If

        cal_obj = Nothing

    End Sub

    'Aggiunge un elemento
    Sub GrowLines(ByRef NewSize As Integer, ByRef ArrStr() As String)
        ' Headers must already be allocated, since UBound reads its current upper bound. For
        ' example, with an upper bound of 4, NewSize becomes 5, the array grows to indices 0
        ' through 5 with old entries kept, and the caller writes at index 5.
        NewSize = UBound(ArrStr) + 1
        ReDim Preserve ArrStr(NewSize)
    End Sub


    ''' <summary>
    ''' Sets MaxLineLength to the longest trimmed line in Headers, skipping lines that start with
    ''' ten asterisks. It also replaces empty entries with a single space as it scans.
    ''' </summary>
    Sub ComputeMaxLineLength()
        Dim i, a, b As Integer
        MaxLineLength = 0 'Misura della linea più lunga del documento
        a = UBound(Headers)
        ' The loop starts at index 1, so Headers(0) is neither measured nor changed.
        For i = 1 To a
            ' Empty entries are overwritten in Headers itself, so this scan changes the array and
            ' does not only measure it.
            If Headers(i) = "" Then
                Headers(i) = " "
            End If
            'Se non è una linea che inizia con "*" la esamino
            If Left(Headers(i), 10) <> New String("*"c, 10) Then
                'Calcolo la larghezza linee
                b = Len(Trim(Headers(i)))
                ' The length is taken after Trim, so leading and trailing spaces do not count. For
                ' example, "  AB  " counts as 2.
                If b > MaxLineLength Then
                    MaxLineLength = b
                End If
            End If
        Next i
    End Sub

End Module
End Namespace
