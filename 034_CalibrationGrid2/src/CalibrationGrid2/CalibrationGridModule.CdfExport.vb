' Builds a calibration data file in XML from one calibration. The calibration is first exported to
' a temporary XML file and read back into a DataSet. Its tables are then turned into SW-INSTANCE
' elements that are spliced into the template held in My.Resources.cdfxmodel. WriteCdfFile runs
' the whole path in a fixed order: an optional object of tipo 50, plain values, shared axes,
' curves, maps, then the first object of tipo 10. SharedAxisKeyName resolves the names that curves
' and maps use to refer to shared axes, and it reads the same ApplicationState.PrimaryKeyField
' that names the instances. The file is written only when no step threw and every instance got a
' non-empty name; otherwise a localized critical message is shown and False is returned.
Imports LandaVik.StringModule
Imports TorriRix.ArrayHelper
Imports System.IO
Imports System.Text
Imports ECTBaseClassLibrary.Calibration
Imports App.State
Imports App.Data
Imports App.Messages
Imports CalibrationExport

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' Returns True only when the export, the dataset read, all instance building and the final
    ''' write succeed and no instance was left without a name. c indexes
    ''' ApplicationState.Calibrations and is also passed to the export and to GetType50SizeAndIndex.
    ''' list_index_to_filter is handed unchanged to the export. AsamOpZp goes to the export and also
    ''' decides whether the tipo 50 instance is emitted. On failure the user sees message 230 or 231
    ''' before False is returned.
    ''' </summary>
    Public Function WriteCdfFile(ByVal c As Integer, ByVal dest_file_name As String, ByVal cdfx_file_path As String, ByVal a2l_file As String, ByVal data_file As String, ByVal response_value As Integer, ByVal response_value_data As Byte(), ByVal AsamOpZp As Boolean, Optional ByVal list_index_to_filter As List(Of Integer) = Nothing) As Boolean

        ' Cleared by any failing step; later steps test it, so nothing is written once it is
        ' False.
        Dim rVal As Boolean = True
        ' Holds the exception text shown in message 230; it stays empty when the export itself
        ' reports failure.
        Dim mess As String = ""
        ' Counts instances whose chosen name came out empty; any count above zero blocks the write
        ' and selects message 231 instead of 230.
        Dim num_var_no_name As Integer = 0

        ' The template is edited as a string: indentation first, then header placeholders, and
        ' {instances} only at the very end once all instance text exists.
        Dim modXml As String = My.Resources.cdfxmodel
        ' Runs of spaces are replaced longest first so each indent is mapped as a whole. A line
        ' indented by 8 spaces matches the 8-space pattern and becomes Tabbi(4); starting with the
        ' 2-space pattern would instead have turned it into four Tabbi(1). This happens before any
        ' placeholder is filled, so spaces inside inserted values are left alone.
        modXml = modXml.Replace("            ", Tabbi(6))
        modXml = modXml.Replace("          ", Tabbi(5))
        modXml = modXml.Replace("        ", Tabbi(4))
        modXml = modXml.Replace("      ", Tabbi(3))
        modXml = modXml.Replace("    ", Tabbi(2))
        modXml = modXml.Replace("  ", Tabbi(1))
        ' Header values come from the running assembly's version and product name, and {name}
        ' receives the cdfx path. The system, instance-tree, A2L and data-file names are filled
        ' with fixed text or left empty.
        modXml = modXml.Replace("{creator_version}", My.Application.Info.Version.ToString)
        modXml = modXml.Replace("{creator}", My.Application.Info.ProductName)
        modXml = modXml.Replace("{name}", cdfx_file_path)
        modXml = modXml.Replace("{system_short_name}", "information-not-available")
        modXml = modXml.Replace("{instance_tree_short_name}", "")
        modXml = modXml.Replace("{a2l_file_name}", "")
        modXml = modXml.Replace("{data_file_name}", "")

        ' Nesting depth passed to Tabbi for every emitted line. Each instance block raises it on
        ' opening tags and lowers it on closing ones, so it is back at 5 after every complete
        ' SW-INSTANCE. Any new block must keep its increments and decrements paired, or every
        ' later instance shifts.
        Dim stratima As Integer = 5
        ' Collects all SW-INSTANCE text; it reaches the template only if the whole run succeeds,
        ' so a failure midway discards partial output.
        Dim xmlInstances As New Text.StringBuilder
        ' Temporary file that receives the intermediate export; it is deleted after the Try block
        ' whether or not reading succeeded.
        Dim d As String = Path.GetTempFileName()
        ' The intermediate export fills the temp file with the tables read below. If it reports
        ' failure nothing is read, rVal becomes False, and the user sees message 230 with an empty
        ' reason.
        If CalibrationReportWriter.ExportCalibrationToXml(c, d, "", True, False, False, True, True, True, True, False, Nothing, -1, list_index_to_filter, True, AsamOpZp) Then
            ' Any exception inside, such as a missing table or an axis with no matching array row,
            ' is caught once here and ends the whole build. Its text is shown via message 230,
            ' unless an unnamed instance was already counted, in which case 231 is shown.
            Try

                Dim ds As New DataSet()
                ' XmlReadMode.ReadSchema takes the table structure from the schema inside the
                ' file, so the tables named below exist only if the export wrote them. A missing
                ' table gives Nothing, and the first .Rows access on it throws.
                ds.ReadXml(d, XmlReadMode.ReadSchema)

                ' Only when AsamOpZp is set, the first object of tipo 50 becomes an ASCII instance
                ' placed before every table-driven instance.
                If AsamOpZp Then
                    ' Element 0 of OGGETTI_ARRAY is never visited; this and the other object loops
                    ' start at 1 and stop at UBound, so an array with only element 0 yields
                    ' nothing here.
                    For i = 1 To UBound(ApplicationState.Calibrations(c).OGGETTI_ARRAY)
                        If ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).tipo = 50 Then

                            Dim FactoryName As String = ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).FactoryName
                            Dim IdentifierOggetto As String = ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1).Trim
                            Dim ASAPName As String = ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).ASAPName.Trim
                            Dim NomeOggetto As String = ""
                            ' Name selection by key field, repeated in every loop. FactoryName is
                            ' used untrimmed, while the display identifier (indexed by
                            ' LanguageIndex + 1) and the ASAP name are trimmed. A key field
                            ' outside these three cases leaves the name empty, which is then
                            ' counted as unnamed.
                            Select Case ApplicationState.PrimaryKeyField
                                Case KeyFieldEnum.FactoryName
                                    NomeOggetto = FactoryName
                                Case KeyFieldEnum.Identifier
                                    NomeOggetto = IdentifierOggetto
                                Case KeyFieldEnum.ASAPName
                                    NomeOggetto = ASAPName
                            End Select
                            ' An empty name does not stop this loop; the instance is still built,
                            ' and the count only blocks the write later.
                            If NomeOggetto = "" Then
                                num_var_no_name = num_var_no_name + 1
                            End If
                            ' By default the instance value is just the cdfx path; it is rebuilt
                            ' below only when the size from GetType50SizeAndIndex leaves room.
                            Dim val As String = cdfx_file_path
                            Dim type50Index As Integer
                            ' tot_bytes is the byte budget used by the size test and by the filler
                            ' length below.
                            Dim tot_bytes As Integer = GetType50SizeAndIndex(c, type50Index)
                            Dim bytes_val As Integer = Encoding.UTF8.GetBytes(cdfx_file_path).Length
                            ' The test compares the UTF-8 byte length of the path, not its
                            ' character count, so non-ASCII characters use up more of the budget.
                            ' Example: with tot_bytes 40, a path of up to 23 bytes passes; a
                            ' 24-byte path fails and val keeps the bare path.
                            If tot_bytes - 17 >= bytes_val Then
                                ' The tail carries the trimmed A2L and data file names separated
                                ' by one space. For example, "a.a2l" and "b.hex" give the 11-byte
                                ' "a.a2l b.hex".
                                Dim str_to_save As String = a2l_file.Trim & " " & data_file.Trim
                                Dim array_nomeoggetto As Byte() = Encoding.UTF8.GetBytes(cdfx_file_path)
                                Dim array_file_path As Byte() = Encoding.UTF8.GetBytes(str_to_save)
                                Dim array_remain_filler_val As Byte() = {}
                                ' Filler fills the gap so the three parts total tot_bytes.
                                ' Example: tot_bytes 40, a 9-byte path and the 11-byte tail give
                                ' 20 filler bytes and 40 bytes in all. When path plus tail already
                                ' reach tot_bytes, no filler is made and the parts are joined as
                                ' they are.
                                If tot_bytes - array_nomeoggetto.Length - array_file_path.Length > 0 Then
                                    Array.Resize(array_remain_filler_val, tot_bytes - array_nomeoggetto.Length - array_file_path.Length)
                                    For q = 0 To array_remain_filler_val.Length - 1
                                        ' Every filler byte gets the value ASCASCII(" ") returns.
                                        array_remain_filler_val(q) = ASCASCII(" ")
                                    Next
                                End If
                                ' The parts are passed in the order path, filler, tail, and the
                                ' result is decoded back from UTF-8 into val.
                                Dim arCombined As Byte() = ConcatArrayLINQ(array_nomeoggetto, array_remain_filler_val, array_file_path)
                                val = Encoding.UTF8.GetString(arCombined)
                            End If

                            xmlInstances.Append(System.Environment.NewLine)
                            ' The tipo 50 instance always gets category ASCII and an empty unit,
                            ' unlike table rows, whose unit comes from their data.
                            xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<SHORT-NAME>" & NomeOggetto & "</SHORT-NAME>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>ASCII</CATEGORY>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<SW-VALUE-CONT>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & "></UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                            Dim v As String = ""

                            ' This value goes through EncodeHtmlEntities, while the table-driven
                            ' text values below go through PULISCI_STRINGA_PER_XML.
                            v = EncodeHtmlEntities(val)

                            stratima = stratima + 1
                            ' xml:space set to preserve tells XML consumers to keep the whitespace
                            ' in the value, including any filler.
                            xmlInstances.Append(Tabbi(stratima) & "<VT xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & v & "</VT>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-VALUE-CONT>" & System.Environment.NewLine)
                            ' History XML is appended only when historys has an entry at this
                            ' object's index, so an object without one simply gets no history
                            ' block. The block sits inside SW-INSTANCE at the same depth as
                            ' SW-VALUE-CONT.
                            If ApplicationState.Calibrations(c).historys.Length > i Then xmlInstances.Append(ApplicationState.Calibrations(c).historys(i).GetXMLString(Tabbi(stratima)))

                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-INSTANCE>" & System.Environment.NewLine)

                            ' Only the first tipo 50 object is exported.
                            Exit For

                        End If
                    Next
                End If

                'CALIBRATION VALUES


                For j = 0 To ds.Tables("CalibrationValues").Rows.Count - 1
                    ' Each CalibrationValues row becomes one scalar or text instance.
                    Dim CalibrationRow As DataRow = ds.Tables("CalibrationValues").Rows(j)
                    Dim FactoryName As String = Convert.ToString(CalibrationRow("FactoryName"))
                    Dim IdentifierOggetto As String = Convert.ToString(CalibrationRow("VarName")).Trim
                    Dim ASAPName As String = Convert.ToString(CalibrationRow("ASAPName")).Trim
                    Dim NomeOggetto As String = ""
                    Select Case ApplicationState.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            NomeOggetto = FactoryName
                        Case KeyFieldEnum.Identifier
                            NomeOggetto = IdentifierOggetto
                        Case KeyFieldEnum.ASAPName
                            NomeOggetto = ASAPName
                    End Select

                    If NomeOggetto = "" Then
                        num_var_no_name = num_var_no_name + 1
                    End If

                    'XML
                    Dim tipo As Integer = 0
                    Dim objectIdx As Integer = -1
                    ' Type and history index come from the first object whose FactoryName equals
                    ' the row's untrimmed FactoryName. Without a match, tipo stays 0 and the row
                    ' is written as VALUE. objectIdx also stays -1, so no history is added.
                    For oD = 1 To UBound(ApplicationState.Calibrations(c).OGGETTI_ARRAY)
                        If ApplicationState.Calibrations(c).OGGETTI_ARRAY(oD).FactoryName = FactoryName Then
                            tipo = ApplicationState.Calibrations(c).OGGETTI_ARRAY(oD).tipo
                            objectIdx = oD
                            Exit For
                        End If
                    Next
                    ' Each table row starts its instance at the depth left by the previous one,
                    ' which is 5 when all blocks balance.
                    xmlInstances.Append(System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    xmlInstances.Append(Tabbi(stratima) & "<SHORT-NAME>" & NomeOggetto & "</SHORT-NAME>" & System.Environment.NewLine)

                    ' tipo 6 selects the text form: category ASCII here and a VT element below.
                    ' Every other tipo gives VALUE with a V element.
                    Select Case (tipo)
                        Case 6
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>ASCII</CATEGORY>" & System.Environment.NewLine)
                        Case Else
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>VALUE</CATEGORY>" & System.Environment.NewLine)
                    End Select

                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUE-CONT>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    ' Units pass through PULISCI_STRINGA_PER_XML; a DBNull unit converts to an
                    ' empty string.
                    xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("Var_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)

                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)

                    stratima = stratima + 1
                    Select Case (tipo)
                        Case 6
                            xmlInstances.Append(Tabbi(stratima) & "<VT xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("Var_Value"))) & "</VT>" & System.Environment.NewLine)
                        Case Else
                            ' Numeric values are written exactly as the row holds them, with no
                            ' cleaning or trimming.
                            xmlInstances.Append(Tabbi(stratima) & "<V>" & Convert.ToString(CalibrationRow("Var_Value")) & "</V>" & System.Environment.NewLine)
                    End Select

                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUE-CONT>" & System.Environment.NewLine)
                    ' Same guard as for the tipo 50 instance, but using the matched object index,
                    ' and skipped entirely when no object matched.
                    If objectIdx > -1 Then
                        If ApplicationState.Calibrations(c).historys.Length > objectIdx Then xmlInstances.Append(ApplicationState.Calibrations(c).historys(objectIdx).GetXMLString(Tabbi(stratima)))
                    End If

                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-INSTANCE>" & System.Environment.NewLine)

                Next

                'SHARED AXIS
                For j = 0 To ds.Tables("CalibrationSharedAxes").Rows.Count - 1
                    ' Shared axes are written before curves and maps, which later point to them
                    ' through SW-INSTANCE-REF.
                    Dim CalibrationRow As DataRow = ds.Tables("CalibrationSharedAxes").Rows(j)
                    Dim FactoryName As String = Convert.ToString(CalibrationRow("FactoryName"))
                    Dim IdentifierOggetto As String = Convert.ToString(CalibrationRow("VarName")).Trim
                    Dim ASAPName As String = Convert.ToString(CalibrationRow("ASAPName")).Trim
                    Dim NomeOggetto As String = ""
                    Select Case ApplicationState.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            NomeOggetto = FactoryName
                        Case KeyFieldEnum.Identifier
                            NomeOggetto = IdentifierOggetto
                        Case KeyFieldEnum.ASAPName
                            NomeOggetto = ASAPName
                    End Select

                    If NomeOggetto = "" Then
                        num_var_no_name = num_var_no_name + 1
                    End If

                    'XML
                    Dim objectIdx As Integer = -1
                    ' Only the history index is looked up here; shared axes always get category
                    ' COM_AXIS, whatever the object's tipo.
                    For oD = 1 To UBound(ApplicationState.Calibrations(c).OGGETTI_ARRAY)
                        If ApplicationState.Calibrations(c).OGGETTI_ARRAY(oD).FactoryName = FactoryName Then
                            objectIdx = oD
                            Exit For
                        End If
                    Next
                    xmlInstances.Append(System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    xmlInstances.Append(Tabbi(stratima) & "<SHORT-NAME>" & NomeOggetto & "</SHORT-NAME>" & System.Environment.NewLine)

                    xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>COM_AXIS</CATEGORY>" & System.Environment.NewLine)

                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUE-CONT>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<SW-ARRAYSIZE>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    ' SW-ARRAYSIZE takes BreakPoint1_Count as trimmed text; it is not compared
                    ' with the number of values written below.
                    xmlInstances.Append(Tabbi(stratima) & "<V>" & Convert.ToString(CalibrationRow("BreakPoint1_Count")).Trim & "</V>" & System.Environment.NewLine)
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-ARRAYSIZE>" & System.Environment.NewLine)

                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                    ' Axis values live in CalibrationArrayDataRow, joined to this row by
                    ' ArrayIndex through a DataTable filter expression. Only the first matching
                    ' row is used. With no match, the (0) index throws and the whole export fails
                    ' through the Catch.
                    Dim CalibrationArrayDataRow() As DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(CalibrationRow("ArrayIndex")))

                    ' Values are a semicolon-separated list, each trimmed into its own V. For
                    ' example, "0; 10;20" gives three V elements: 0, 10 and 20. An empty list
                    ' still yields one empty V, because Split of an empty string returns one empty
                    ' element.
                    Dim vals() As String = Split(Convert.ToString(CalibrationArrayDataRow(0)("Values")), ";")
                    stratima = stratima + 1

                    For kVal = 0 To vals.Length - 1

                        xmlInstances.Append(Tabbi(stratima) & "<V>" & vals(kVal).Trim & "</V>" & System.Environment.NewLine)
                    Next
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUE-CONT>" & System.Environment.NewLine)
                    If objectIdx > -1 Then
                        If ApplicationState.Calibrations(c).historys.Length > objectIdx Then xmlInstances.Append(ApplicationState.Calibrations(c).historys(objectIdx).GetXMLString(Tabbi(stratima)))
                    End If

                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-INSTANCE>" & System.Environment.NewLine)

                Next

                'CURVES

                For j = 0 To ds.Tables("CalibrationCurves").Rows.Count - 1
                    ' Curves use the same naming and object lookup as values, plus the axis part
                    ' that follows their values.
                    Dim CalibrationRow As DataRow = ds.Tables("CalibrationCurves").Rows(j)
                    Dim FactoryName As String = Convert.ToString(CalibrationRow("FactoryName"))
                    Dim IdentifierOggetto As String = Convert.ToString(CalibrationRow("VarName")).Trim
                    Dim ASAPName As String = Convert.ToString(CalibrationRow("ASAPName")).Trim
                    Dim NomeOggetto As String = ""
                    Select Case ApplicationState.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            NomeOggetto = FactoryName
                        Case KeyFieldEnum.Identifier
                            NomeOggetto = IdentifierOggetto
                        Case KeyFieldEnum.ASAPName
                            NomeOggetto = ASAPName
                    End Select

                    If NomeOggetto = "" Then
                        num_var_no_name = num_var_no_name + 1
                    End If

                    'XML

                    Dim curv_type As String = "CURVE"
                    Dim objectIdx As Integer = -1
                    For oD = 1 To UBound(ApplicationState.Calibrations(c).OGGETTI_ARRAY)
                        If ApplicationState.Calibrations(c).OGGETTI_ARRAY(oD).FactoryName = FactoryName Then
                            ' A matched object with BpVirtuali set turns the curve into VAL_BLK,
                            ' which keeps the values but gets no axis container. An unmatched
                            ' curve stays CURVE.
                            If ApplicationState.Calibrations(c).OGGETTI_ARRAY(oD).BpVirtuali Then
                                curv_type = "VAL_BLK"
                            End If
                            objectIdx = oD
                            Exit For
                        End If
                    Next
                    xmlInstances.Append(System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    xmlInstances.Append(Tabbi(stratima) & "<SHORT-NAME>" & NomeOggetto & "</SHORT-NAME>" & System.Environment.NewLine)

                    ' Category is CURVE or VAL_BLK, as decided by the lookup above.
                    xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>" & curv_type & "</CATEGORY>" & System.Environment.NewLine)

                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUE-CONT>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("Var_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<SW-ARRAYSIZE>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    ' As with shared axes, the size comes from BreakPoint1_Count and the values
                    ' from the first CalibrationArrayDataRow row with the same ArrayIndex.
                    xmlInstances.Append(Tabbi(stratima) & "<V>" & Convert.ToString(CalibrationRow("BreakPoint1_Count")).Trim & "</V>" & System.Environment.NewLine)
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-ARRAYSIZE>" & System.Environment.NewLine)

                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                    Dim CalibrationArrayDataRow() As DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(CalibrationRow("ArrayIndex")))

                    Dim vals() As String = Split(Convert.ToString(CalibrationArrayDataRow(0)("Values")), ";")
                    stratima = stratima + 1
                    For kVal = 0 To vals.Length - 1
                        xmlInstances.Append(Tabbi(stratima) & "<V>" & vals(kVal).Trim & "</V>" & System.Environment.NewLine)
                    Next
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUE-CONT>" & System.Environment.NewLine)


                    ' Only CURVE instances carry an axis; the check uses the category string set
                    ' during the lookup.
                    If curv_type <> "VAL_BLK" Then

                        ' With no breakpoint factory name, the curve has its own STD_AXIS, whose
                        ' values come from CalibrationArrayTopRow. Otherwise it is a COM_AXIS that
                        ' points to the shared axis by that axis's name under the current key field.
                        If Convert.ToString(CalibrationRow("BreakPoint1_FactoryName")) = "" Then


                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONTS>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>STD_AXIS</CATEGORY>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                            ' Only the first matching top row is used; a curve without one throws
                            ' at the (0) index and fails the export.
                            Dim CalibrationArrayTopRow() As DataRow = ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & Convert.ToString(CalibrationRow("ArrayIndex")))

                            Dim valsx() As String = Split(Convert.ToString(CalibrationArrayTopRow(0)("Values")), ";")
                            stratima = stratima + 1
                            For kVal = 0 To valsx.Length - 1
                                xmlInstances.Append(Tabbi(stratima) & "<V>" & valsx(kVal).Trim & "</V>" & System.Environment.NewLine)
                            Next
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONTS>" & System.Environment.NewLine)

                        Else



                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONTS>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>COM_AXIS</CATEGORY>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                            ' For an axis present in CalibrationSharedAxes, SharedAxisKeyName
                            ' returns the same name that axis received as SHORT-NAME above, so the
                            ' reference matches under the current key field.
                            xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE-REF>" & SharedAxisKeyName(ds, Convert.ToString(CalibrationRow("BreakPoint1_FactoryName"))) & "</SW-INSTANCE-REF>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONTS>" & System.Environment.NewLine)

                        End If

                    End If

                    ' History follows the axis container, still one level inside SW-INSTANCE.
                    If objectIdx > -1 Then
                        If ApplicationState.Calibrations(c).historys.Length > objectIdx Then xmlInstances.Append(ApplicationState.Calibrations(c).historys(objectIdx).GetXMLString(Tabbi(stratima)))
                    End If

                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-INSTANCE>" & System.Environment.NewLine)

                Next


                'MAPS

                For j = 0 To ds.Tables("CalibrationMaps").Rows.Count - 1
                    ' Maps follow curves: values are grouped by row and, unless VAL_BLK, two axes
                    ' follow.
                    Dim CalibrationRow As DataRow = ds.Tables("CalibrationMaps").Rows(j)
                    Dim FactoryName As String = Convert.ToString(CalibrationRow("FactoryName"))
                    Dim IdentifierOggetto As String = Convert.ToString(CalibrationRow("VarName")).Trim
                    Dim ASAPName As String = Convert.ToString(CalibrationRow("ASAPName")).Trim
                    Dim NomeOggetto As String = ""
                    Select Case ApplicationState.PrimaryKeyField
                        Case KeyFieldEnum.FactoryName
                            NomeOggetto = FactoryName
                        Case KeyFieldEnum.Identifier
                            NomeOggetto = IdentifierOggetto
                        Case KeyFieldEnum.ASAPName
                            NomeOggetto = ASAPName
                    End Select

                    If NomeOggetto = "" Then
                        num_var_no_name = num_var_no_name + 1
                    End If

                    'XML

                    Dim mapType As String = "MAP"
                    Dim objectIdx As Integer = -1
                    ' BpVirtuali on the matched object turns the map into VAL_BLK exactly as for
                    ' curves.
                    For oD = 1 To UBound(ApplicationState.Calibrations(c).OGGETTI_ARRAY)
                        If ApplicationState.Calibrations(c).OGGETTI_ARRAY(oD).FactoryName = FactoryName Then
                            If ApplicationState.Calibrations(c).OGGETTI_ARRAY(oD).BpVirtuali Then
                                mapType = "VAL_BLK"
                            End If
                            objectIdx = oD
                            Exit For
                        End If
                    Next
                    xmlInstances.Append(System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    xmlInstances.Append(Tabbi(stratima) & "<SHORT-NAME>" & NomeOggetto & "</SHORT-NAME>" & System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>" & mapType & "</CATEGORY>" & System.Environment.NewLine)
                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUE-CONT>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("Var_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)

                    xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                    stratima = stratima + 1
                    ' The "Index" sort argument orders the data rows so the VG groups come out in
                    ' row order. The same filter and sort are reused for the second axis, so its
                    ' breakpoints line up with the groups.
                    Dim CalibrationArrayDataRow() As DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(CalibrationRow("ArrayIndex")), "Index")

                    ' Each data row becomes one VG holding that row's values. For example, three
                    ' rows of four values produce three VG elements of four V each.
                    For localRows = 0 To CalibrationArrayDataRow.Length - 1
                        xmlInstances.Append(Tabbi(stratima) & "<VG>" & System.Environment.NewLine)
                        Dim vals() As String = Split(Convert.ToString(CalibrationArrayDataRow(localRows)("Values")), ";")
                        stratima = stratima + 1
                        For kVal = 0 To vals.Length - 1
                            xmlInstances.Append(Tabbi(stratima) & "<V>" & vals(kVal).Trim & "</V>" & System.Environment.NewLine)
                        Next
                        stratima = stratima - 1
                        xmlInstances.Append(Tabbi(stratima) & "</VG>" & System.Environment.NewLine)
                    Next

                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-VALUE-CONT>" & System.Environment.NewLine)

                    If mapType <> "VAL_BLK" Then

                        ' The branch is decided by BreakPoint1_FactoryName alone. Empty gives two
                        ' STD_AXIS blocks; non-empty gives two COM_AXIS references, one per
                        ' breakpoint factory name.
                        If Convert.ToString(CalibrationRow("BreakPoint1_FactoryName")) = "" Then


                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONTS>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>STD_AXIS</CATEGORY>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                            ' The first axis takes the values of the first CalibrationArrayTopRow
                            ' row for this ArrayIndex. In the three-by-four example this gives
                            ' four breakpoints, one per value in each VG.
                            Dim CalibrationArrayTopRow() As DataRow = ds.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & Convert.ToString(CalibrationRow("ArrayIndex")))
                            Dim valsx() As String = Split(Convert.ToString(CalibrationArrayTopRow(0)("Values")), ";")
                            stratima = stratima + 1
                            For kVal = 0 To valsx.Length - 1
                                xmlInstances.Append(Tabbi(stratima) & "<V>" & valsx(kVal).Trim & "</V>" & System.Environment.NewLine)
                            Next
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONT>" & System.Environment.NewLine)

                            ' The second axis opens at the same depth as the first, inside the
                            ' single SW-AXIS-CONTS.
                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>STD_AXIS</CATEGORY>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("BreakPoint2_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            Dim CalibrationArrayDataRow2() As DataRow = ds.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & Convert.ToString(CalibrationRow("ArrayIndex")), "Index")

                            For localRows = 0 To CalibrationArrayDataRow2.Length - 1
                                ' The second axis takes the trimmed RowHeader of each data row in
                                ' Index order. The three-row example therefore gives three
                                ' breakpoints, one per VG.
                                xmlInstances.Append(Tabbi(stratima) & "<V>" & Convert.ToString(CalibrationArrayDataRow2(localRows)("RowHeader")).Trim & "</V>" & System.Environment.NewLine)
                            Next

                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONTS>" & System.Environment.NewLine)
                        Else

                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONTS>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>COM_AXIS</CATEGORY>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("BreakPoint1_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                            ' Each reference is resolved by SharedAxisKeyName with its own
                            ' breakpoint factory name. An axis not found in CalibrationSharedAxes
                            ' is referenced by that factory name.
                            xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE-REF>" & SharedAxisKeyName(ds, Convert.ToString(CalibrationRow("BreakPoint1_FactoryName"))) & "</SW-INSTANCE-REF>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONT>" & System.Environment.NewLine)

                            ' The second shared axis is the one named by BreakPoint2_FactoryName.
                            xmlInstances.Append(Tabbi(stratima) & "<SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima + 1
                            xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>COM_AXIS</CATEGORY>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & ">" & PULISCI_STRINGA_PER_XML(Convert.ToString(CalibrationRow("BreakPoint2_Unit"))) & "</UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                            xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE-REF>" & SharedAxisKeyName(ds, Convert.ToString(CalibrationRow("BreakPoint2_FactoryName"))) & "</SW-INSTANCE-REF>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONT>" & System.Environment.NewLine)
                            stratima = stratima - 1
                            xmlInstances.Append(Tabbi(stratima) & "</SW-AXIS-CONTS>" & System.Environment.NewLine)
                        End If

                    End If

                    ' As for the other tables, history is added only for a matched object that has
                    ' an entry in historys.
                    If objectIdx > -1 Then
                        If ApplicationState.Calibrations(c).historys.Length > objectIdx Then xmlInstances.Append(ApplicationState.Calibrations(c).historys(objectIdx).GetXMLString(Tabbi(stratima)))
                    End If

                    stratima = stratima - 1
                    xmlInstances.Append(Tabbi(stratima) & "</SW-INSTANCE>" & System.Environment.NewLine)

                Next



                ' After all tables, the first object of tipo 10, if any, becomes a VALUE instance
                ' holding response_value. This runs whether or not AsamOpZp is set.
                For i = 1 To UBound(ApplicationState.Calibrations(c).OGGETTI_ARRAY)
                    If ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).tipo = 10 Then
                        Dim FactoryName As String = ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).FactoryName
                        Dim IdentifierOggetto As String = ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1).Trim
                        Dim ASAPName As String = ApplicationState.Calibrations(c).OGGETTI_ARRAY(i).ASAPName.Trim
                        Dim NomeOggetto As String = ""
                        Select Case ApplicationState.PrimaryKeyField
                            Case KeyFieldEnum.FactoryName
                                NomeOggetto = FactoryName
                            Case KeyFieldEnum.Identifier
                                NomeOggetto = IdentifierOggetto
                            Case KeyFieldEnum.ASAPName
                                NomeOggetto = ASAPName
                        End Select
                        If NomeOggetto = "" Then
                            num_var_no_name = num_var_no_name + 1
                        End If
                        xmlInstances.Append(System.Environment.NewLine)
                        xmlInstances.Append(Tabbi(stratima) & "<SW-INSTANCE>" & System.Environment.NewLine)
                        stratima = stratima + 1
                        xmlInstances.Append(Tabbi(stratima) & "<SHORT-NAME>" & NomeOggetto & "</SHORT-NAME>" & System.Environment.NewLine)
                        xmlInstances.Append(Tabbi(stratima) & "<CATEGORY>VALUE</CATEGORY>" & System.Environment.NewLine)
                        xmlInstances.Append(Tabbi(stratima) & "<SW-VALUE-CONT>" & System.Environment.NewLine)
                        stratima = stratima + 1
                        ' Its unit is empty and nothing is looked up in the dataset; name and
                        ' history come straight from OGGETTI_ARRAY.
                        xmlInstances.Append(Tabbi(stratima) & "<UNIT-DISPLAY-NAME xml:space=" & Virgolette() & " preserve" & Virgolette() & "></UNIT-DISPLAY-NAME>" & System.Environment.NewLine)
                        xmlInstances.Append(Tabbi(stratima) & "<SW-VALUES-PHYS>" & System.Environment.NewLine)
                        stratima = stratima + 1
                        ' response_value is written with ToString, so 42 becomes <V>42</V>.
                        xmlInstances.Append(Tabbi(stratima) & "<V>" & response_value.ToString & "</V>" & System.Environment.NewLine)
                        stratima = stratima - 1
                        xmlInstances.Append(Tabbi(stratima) & "</SW-VALUES-PHYS>" & System.Environment.NewLine)
                        stratima = stratima - 1
                        xmlInstances.Append(Tabbi(stratima) & "</SW-VALUE-CONT>" & System.Environment.NewLine)
                        ' As in the other loops, history is added only when historys reaches index
                        ' i.
                        If ApplicationState.Calibrations(c).historys.Length > i Then xmlInstances.Append(ApplicationState.Calibrations(c).historys(i).GetXMLString(Tabbi(stratima)))
                        stratima = stratima - 1
                        xmlInstances.Append(Tabbi(stratima) & "</SW-INSTANCE>" & System.Environment.NewLine)
                        ' Stops after the first match, so at most one response instance is
                        ' written.
                        Exit For
                    End If
                Next

            Catch ex As Exception
                ' The instances built so far are dropped, because rVal is now False and the
                ' template is never filled.
                mess = ex.Message
                rVal = False
            End Try
        Else
            rVal = False
        End If

        ' The temporary export is removed after a success, after a failed export and after a
        ' caught exception alike.
        If File.Exists(d) Then
            File.Delete(d)
        End If


        ' An unnamed instance turns a successful build into a failure, so a file with empty
        ' SHORT-NAME elements is never written.
        If rVal Then
            If num_var_no_name > 0 Then rVal = False
        End If

        If rVal Then

            ' {instances} is filled last, after the space-to-Tabbi conversion, so instance text
            ' keeps the indentation it was built with.
            modXml = modXml.Replace("{instances}", xmlInstances.ToString)
            Try
                ' WriteAllText replaces any existing file at dest_file_name; write errors are
                ' caught and reported like build errors.
                File.WriteAllText(dest_file_name, modXml)
            Catch ex As Exception
                mess = ex.Message
                rVal = False
            End Try

        End If

        ' Message 231, with the unnamed count, is shown whenever any instance lacked a name, even
        ' if an exception also occurred. Otherwise message 230 is shown, with the destination and
        ' the exception text, which is empty when the export itself failed.
        If rVal = False Then
            If num_var_no_name = 0 Then
                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 230, New String() {dest_file_name, mess})
            Else
                GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 231, New String() {dest_file_name, Convert.ToString(num_var_no_name)})
            End If
        End If

        Return rVal
    End Function

    ''' <summary>
    ''' Maps a shared axis factory name to the name used as that axis's SHORT-NAME, so COM_AXIS
    ''' references in curves and maps point at an instance written earlier.
    ''' </summary>
    Private Function SharedAxisKeyName(ByVal ds As DataSet, ByVal axisFactoryName As String) As String
        ' Linear scan: the first row whose untrimmed FactoryName is exactly equal wins.
        For Each axisRow As DataRow In ds.Tables("CalibrationSharedAxes").Rows
            If Convert.ToString(axisRow("FactoryName")) = axisFactoryName Then
                ' Identifier and ASAPName return the trimmed column value, as in WriteCdfFile. Any
                ' other key field, including FactoryName, falls through to the factory name
                ' itself.
                Select Case ApplicationState.PrimaryKeyField
                    Case KeyFieldEnum.Identifier
                        Return Convert.ToString(axisRow("VarName")).Trim
                    Case KeyFieldEnum.ASAPName
                        Return Convert.ToString(axisRow("ASAPName")).Trim
                End Select
                Return axisFactoryName
            End If
        Next
        ' With no matching row, the factory name is returned unchanged, so the reference is still
        ' written rather than failing the export.
        Return axisFactoryName
    End Function

End Module
End Namespace
