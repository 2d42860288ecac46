' Loads calibration data into the per-editor state held in ApplicationState.Calibrations and
' ApplicationState.CalibrationEditors, and every method finds that state through the editor index
' it is given. A file load runs OpenCalibrationFile, then LoadCalibrationDatabase, then
' FinishCalibrationLoad. That chain reads the device database, checks its version, picks a
' descriptor, copies the table bytes into Calibration_0based_Array through LoadCalibrationTable,
' and then reads the descriptor and checksum and rebuilds the group tree. ApplyCalibrationValues
' imports values from an XML dataset into matching grid objects: single values go through
' WriteObjectCalibration and arrays through SetObjectCalibrationValues. ResetCalibrationView
' returns an editor to the empty state when a load fails. SetCalibrationMemoryIndex switches
' between memory calibrations after a license check.
Imports App.Data
Imports App.Menus
Imports App.MenuLocalization
Imports App.Messages
Imports App.Security
Imports App.State
Imports BpGridLayout
Imports Calibration.Conversion
Imports CalibrationEditor
Imports CalibrationEditorCore
Imports CalibrationGrid2
Imports CalibrationLicensing
Imports CalibrationTreeView
Imports DeviceHelpers
Imports DeviceSettings
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports LandaVik.LorneNex
Imports IxneLor
Imports ReportServices

Namespace AppOptions

   Module CalibrationManager

      ''' <summary>
      ''' Prefix for the file name built in automatic mode. LoadCalibrationDatabase appends the
      ''' category's default extension to it, so a prefix of "NEW" with a parameter calibration
      ''' gives "NEW.TAB". Nothing in this module assigns it.
      ''' </summary>
      Public DirectoryPrefix As String

      ''' <summary>
      ''' When True, GetCalibrationFileFilter adds the XML variant (*.TABX, *.ECFX or *.LRNX) to the
      ''' open-dialog filter for the parameter, setup and learn categories. The custom category
      ''' never gets an XML entry, whatever this flag holds.
      ''' </summary>
      Public XmlFiltersEnabled As Boolean = False

      ''' <remarks>
      ''' Apply calibration from an XML calibration file to the grid
      ''' </remarks>
      ''' <param name="calEditorIndex"></param>
      ''' <param name="calFilePath"></param>
      ''' <param name="visualKeyEnum"></param>
      ''' <returns></returns>
      Public Function ApplyCalibrationValues(ByVal calEditorIndex As Integer, ByVal calFilePath As String, ByVal visualKeyEnum As TalvaLor.Calibration.KeyFieldEnum) As Integer

         ' Counts imported rows that were applied to a grid object. Each row is applied to at most
         ' one object, because the object scan stops at the first match. Two rows with the same
         ' key both count, and the later row overwrites the earlier one. The value is returned
         ' unchanged by every early exit, so those exits return 0.
         Dim totalValuesCount As Integer = 0

         ' The dataset takes its table layout from the inline schema in the file, so table and
         ' column names below must match the names that schema declares.
         Dim importedCalibrationDataSet As New DataSet

         ' Any failure while opening or parsing the file ends the import with a count of 0 and no
         ' message, for example a missing path or malformed XML. With DtdProcessing.Prohibit, a
         ' file that contains a DTD also makes the reader throw and lands here.
         Try
            'Cerco di leggere il file XML con il dataset della calibrazione corrente
            Using calibrationReader As Xml.XmlReader = Xml.XmlReader.Create(calFilePath, New Xml.XmlReaderSettings With {.DtdProcessing = Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing})
               ' ReadSchema loads the inline schema first and then the data, so column types come
               ' from the file rather than being inferred.
               importedCalibrationDataSet.ReadXml(calibrationReader, XmlReadMode.ReadSchema)
            End Using

         Catch
            ' Nothing has been written to the grid at this point, so a failed read leaves every
            ' object untouched.
            Return totalValuesCount
         End Try


         ' The CalibrationValues table is required even when the file only carries curves or maps.
         ' Without it the shared-axis, curve and map passes below never run, and the result is 0.
         If Not importedCalibrationDataSet.Tables.Contains("CalibrationValues") Then
            Return totalValuesCount
         End If
         ' Only AsapName matching needs the optional AsapName column, and the check is made once
         ' on the values table. FactoryName and varName imports go ahead without it. An AsapName
         ' key that is absent from a row is read as an empty string and never matches.
         If visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.AsapName And Not importedCalibrationDataSet.Tables("CalibrationValues").Columns.Contains("AsapName") Then
            Return totalValuesCount
         End If

         ' Every row must hold values in FactoryName, VarName and Var_Value. CType to String does
         ' not accept DBNull, and this loop is outside the Try, so a null cell throws to the
         ' caller. Grid objects already written by earlier rows keep their new values.
         For Each importedRow As DataRow In importedCalibrationDataSet.Tables("CalibrationValues").Rows
            Dim importedCalibrationFacoryName As String = CType(importedRow.Item("FactoryName"), String).Trim
            Dim importedCalibrationVarName As String = CType(importedRow.Item("VarName"), String).Trim
            Dim importedCalibrationAsapName As String = ""
            ' Rows from a file without an AsapName column keep an empty key. The non-empty guard
            ' in the matching below then stops them from matching an object whose ASAP name is
            ' also blank.
            If importedRow.Table.Columns.Contains("AsapName") Then importedCalibrationAsapName = CType(importedRow.Item("AsapName"), String).Trim
            Dim importedCalibrationValue As String = CType(importedRow.Item("Var_Value"), String).Trim

            'Scorro tutti gli oggetti non-q (sono tutte numeriche singole)
            Dim myCount As Integer = ApplicationState.Calibrations(calEditorIndex).num_oggetti

            ' Objects are 1-based, from 1 to num_oggetti. Each imported row scans them linearly,
            ' so the cost is rows times objects. After ResetCalibrationView, num_oggetti is 0 and
            ' the loop body never runs.
            For z As Integer = 1 To myCount
               With ApplicationState.Calibrations(calEditorIndex).OGGETTI_ARRAY(z)

                  'Recupero PARAMETRI
                  Dim currentFactoryName As String = .FactoryName.Trim
                  ' The varName key is compared with the display identifier for the current
                  ' language (LanguageIndex + 1). The same file can therefore match different
                  ' objects, or none, after the language changes.
                  Dim currentVarName As String = .DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1).Trim
                  Dim currentASAPVarName As String = .ASAPName.Trim

                  'Applicazione calibrazione
                  If (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.FactoryName) Then
                     ' A match needs a non-empty imported key that is exactly equal to the
                     ' object's key after both are trimmed. The comparison is case-sensitive: "
                     ' RPM_LIMIT " in the file matches an object named "RPM_LIMIT", but
                     ' "rpm_limit" does not.
                     If importedCalibrationFacoryName <> "" And currentFactoryName = importedCalibrationFacoryName Then
                        'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                        CalibrationGridModule.WriteObjectCalibration(calEditorIndex, z, Nothing, "", True, importedCalibrationValue, True)
                        ' The count rises only when a write was issued, so rows with no matching
                        ' object do not count.
                        totalValuesCount += 1
                        ' Leaves only the object loop, so the next imported row starts its own
                        ' scan from object 1.
                        Exit For
                     End If
                  ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.varName) Then
                     ' Same rule as the FactoryName branch, applied to the language-dependent
                     ' display identifier read above.
                     If importedCalibrationVarName <> "" And currentVarName = importedCalibrationVarName Then
                        'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                        CalibrationGridModule.WriteObjectCalibration(calEditorIndex, z, Nothing, "", True, importedCalibrationValue, True)
                        totalValuesCount += 1
                        Exit For
                     End If
                  ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.AsapName) Then
                     ' Same rule again, applied to ASAPName. The guard above has already made sure
                     ' the column exists in the file.
                     If importedCalibrationAsapName <> "" And currentASAPVarName = importedCalibrationAsapName Then
                        'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                        CalibrationGridModule.WriteObjectCalibration(calEditorIndex, z, Nothing, "", True, importedCalibrationValue, True)
                        totalValuesCount += 1
                        Exit For
                     End If
                  End If

               End With

            Next

         Next


         ' Shared-axis pass. A row here only names the object and gives an ArrayIndex. The axis
         ' values come from CalibrationArrayTopRow and the data from CalibrationArrayDataRow,
         ' looked up by the same ArrayIndex. Any of those tables, CalibrationSharedAxes,
         ' CalibrationCurves or CalibrationMaps that is missing from the file is added empty, so
         ' the pass that reads it finds no rows.
         For Each tableName As String In {"CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationArrayTopRow", "CalibrationArrayDataRow"}
            ' An added table has no columns and no rows, so the For Each that reads it finishes at
            ' once. As a result, a file holding only some of these five tables still runs the
            ' passes it can.
            If Not importedCalibrationDataSet.Tables.Contains(tableName) Then importedCalibrationDataSet.Tables.Add(tableName)
         Next
         ' The row only names the target object and an ArrayIndex. For example, ArrayIndex 3 with
         ' a top row of "0;500;1000" and a data row of "10;20;30" gives the axis array
         ' {"0","500","1000"} and the value array {"10","20","30"}.
         For Each importedSharedAxesRow As DataRow In importedCalibrationDataSet.Tables("CalibrationSharedAxes").Rows
            Dim importedCalibrationFacoryName As String = CType(importedSharedAxesRow.Item("FactoryName"), String).Trim
            Dim importedCalibrationVarName As String = CType(importedSharedAxesRow.Item("VarName"), String).Trim
            Dim importedCalibrationAsapName As String = ""
            If importedSharedAxesRow.Table.Columns.Contains("AsapName") Then importedCalibrationAsapName = CType(importedSharedAxesRow.Item("AsapName"), String).Trim
            ' CInt accepts numeric text or numbers, so a filter such as "ArrayIndex=3" is built
            ' from the integer. This lookup always uses numeric text, whatever the cell's original
            ' form.
            Dim arrayIndex As Integer = CInt(importedSharedAxesRow.Item("ArrayIndex"))
            Dim importedCalibrationArrayTopRowArray() As DataRow = importedCalibrationDataSet.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & arrayIndex.ToString)
            Dim importedCalibrationArrayDataRowArray() As DataRow = importedCalibrationDataSet.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & arrayIndex.ToString)
            ' The row is used only when exactly one top row and one data row share its ArrayIndex.
            ' Otherwise it is skipped, nothing is written and the count does not change. Duplicate
            ' ArrayIndex values in either table therefore disable that entry.
            If importedCalibrationArrayTopRowArray.Length <> 1 Or importedCalibrationArrayDataRowArray.Length <> 1 Then
               'Errore!!!
            Else
               ' A DBNull Values cell would throw in this CType, outside any Try.
               Dim values As String = CType(importedCalibrationArrayTopRowArray(0).Item("Values"), String)
               ' Split keeps empty pieces, so "1;2;" gives three elements, the last one empty.
               ' SetObjectCalibrationValues reads only indexes below the object's breakpoint
               ' count: extra elements are ignored, and a shorter array leaves the remaining cells
               ' as they were.
               Dim valuesArray() As String = Split(values, ";")
               ' Shared axes carry no row axis. An empty row-header array means no column-0 header
               ' is written, even if the target object is a two-dimensional one.
               Dim rowHeadersArray() As String = {} 'Qui non esiste
               Dim numericValues As String = CType(importedCalibrationArrayDataRowArray(0).Item("Values"), String)
               Dim numericValuesArray() As String = Split(numericValues, ";")

               'Scorro tutti gli oggetti
               Dim myCount As Integer = ApplicationState.Calibrations(calEditorIndex).num_oggetti

               ' The same first-match scan as in the values pass. The difference is that a hit
               ' hands whole arrays to SetObjectCalibrationValues, which chooses the cells from
               ' the object's tipo.
               For z As Integer = 1 To myCount
                  With ApplicationState.Calibrations(calEditorIndex).OGGETTI_ARRAY(z)

                     'Recupero PARAMETRI
                     Dim currentFactoryName As String = .FactoryName.Trim 'Fa riferimento al FactoryName
                     ' Language-dependent, so a varName import matches only identifiers in the
                     ' current language.
                     Dim currentVarName As String = .DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1).Trim 'Fa riferimento al VarName;
                     Dim currentAsapName As String = .ASAPName.Trim

                     'Applicazione calibrazione
                     If (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.FactoryName) Then
                        If importedCalibrationFacoryName <> "" And currentFactoryName = importedCalibrationFacoryName Then
                           'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.varName) Then
                        If importedCalibrationVarName <> "" And currentVarName = importedCalibrationVarName Then
                           'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.AsapName) Then
                        If importedCalibrationAsapName <> "" And currentAsapName = importedCalibrationAsapName Then
                           'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     End If

                  End With

               Next

            End If

         Next

         ' Curve pass, identical in structure to the shared-axis pass: one top row and one data
         ' row per ArrayIndex, with no row headers. A curve row and a shared-axis row can target
         ' the same object, and the curve pass runs later, so its values win.
         For Each importedCurveRow As DataRow In importedCalibrationDataSet.Tables("CalibrationCurves").Rows
            Dim importedCalibrationFacoryName As String = CType(importedCurveRow.Item("FactoryName"), String).Trim
            Dim importedCalibrationVarName As String = CType(importedCurveRow.Item("VarName"), String).Trim
            Dim importedCalibrationAsapName As String = ""
            If importedCurveRow.Table.Columns.Contains("AsapName") Then importedCalibrationAsapName = CType(importedCurveRow.Item("AsapName"), String).Trim

            ' ArrayIndex values are resolved in the same two lookup tables as the shared axes, so
            ' curves and shared axes must use distinct indexes to avoid the duplicate check below.
            Dim arrayIndex As Integer = CInt(importedCurveRow.Item("ArrayIndex"))
            Dim importedCalibrationArrayTopRowArray() As DataRow = importedCalibrationDataSet.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & arrayIndex.ToString)
            Dim importedCalibrationArrayDataRowArray() As DataRow = importedCalibrationDataSet.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & arrayIndex.ToString)
            ' Mismatched lookups skip the row silently, just as in the shared-axis pass.
            If importedCalibrationArrayTopRowArray.Length <> 1 Or importedCalibrationArrayDataRowArray.Length <> 1 Then
               'Errore!!!
            Else
               Dim values As String = CType(importedCalibrationArrayTopRowArray(0).Item("Values"), String)
               Dim valuesArray() As String = Split(values, ";")
               ' No row axis for curves either, so only row-0 axis values and the data row can be
               ' written.
               Dim rowHeadersArray() As String = {} 'Qui non esiste
               Dim numericValues As String = CType(importedCalibrationArrayDataRowArray(0).Item("Values"), String)
               Dim numericValuesArray() As String = Split(numericValues, ";")

               'Scorro tutti gli oggetti
               Dim myCount As Integer = ApplicationState.Calibrations(calEditorIndex).num_oggetti
               ' One object receives the curve at most: the scan stops at the first object whose
               ' key matches.
               For z As Integer = 1 To myCount
                  With ApplicationState.Calibrations(calEditorIndex).OGGETTI_ARRAY(z)

                     'Recupero PARAMETRI
                     Dim currentFactoryName As String = .FactoryName.Trim 'Fa riferimento al FactoryName
                     Dim currentVarName As String = .DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1).Trim 'Fa riferimento al VarName;
                     Dim currentAsapName As String = .ASAPName.Trim

                     'Applicazione calibrazione
                     If (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.FactoryName) Then
                        If importedCalibrationFacoryName <> "" And currentFactoryName = importedCalibrationFacoryName Then
                           'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.varName) Then
                        If importedCalibrationVarName <> "" And currentVarName = importedCalibrationVarName Then
                           'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.AsapName) Then
                        If importedCalibrationAsapName <> "" And currentAsapName = importedCalibrationAsapName Then
                           'Qui sono in una corrispondenza sufficiente: posso applicare calibrazione
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     End If

                  End With

               Next

            End If

         Next


         ' Map pass. One top row supplies the column axis, and BreakPoint2_Count data rows, each
         ' with its own RowHeader, supply the grid rows. All of them share the map's ArrayIndex.
         For Each importedMapRow As DataRow In importedCalibrationDataSet.Tables("CalibrationMaps").Rows
            Dim importedCalibrationFacoryName As String = CType(importedMapRow.Item("FactoryName"), String).Trim
            Dim importedCalibrationVarName As String = CType(importedMapRow.Item("VarName"), String).Trim
            Dim importedCalibrationAsapName As String = ""
            If importedMapRow.Table.Columns.Contains("AsapName") Then importedCalibrationAsapName = CType(importedMapRow.Item("AsapName"), String).Trim

            Dim arrayIndex As Integer = CInt(importedMapRow.Item("ArrayIndex"))
            ' The number of values taken from each data row, which is the number of columns of the
            ' map.
            Dim breakPoint1Words As Integer = CInt(importedMapRow.Item("BreakPoint1_Count"))
            ' The number of data rows the map must have. It also sizes the row-header array.
            Dim BreakPoint2Count As Integer = CInt(importedMapRow.Item("BreakPoint2_Count"))

            Dim importedCalibrationArrayTopRowArray() As DataRow = importedCalibrationDataSet.Tables("CalibrationArrayTopRow").Select("ArrayIndex=" & arrayIndex.ToString)
            Dim importedCalibrationArrayDataRowArray() As DataRow = importedCalibrationDataSet.Tables("CalibrationArrayDataRow").Select("ArrayIndex=" & arrayIndex.ToString)
            ' The map is used only when exactly one top row exists and the number of data rows
            ' equals BreakPoint2_Count. A map declaring 4 rows but stored with 3 is skipped and
            ' not counted.
            If importedCalibrationArrayTopRowArray.Length <> 1 Or importedCalibrationArrayDataRowArray.Length <> BreakPoint2Count Then
               'Errore!!!
            Else

               'Scansione delle DataRows
               Dim values As String = CType(importedCalibrationArrayTopRowArray(0).Item("Values"), String)
               ' The column-axis values, handled the same way as in the curve pass.
               Dim valuesArray() As String = Split(values, ";")
               Dim rowHeadersArray() As String = {}
               'Ridimensionamento vettori
               Array.Resize(rowHeadersArray, BreakPoint2Count)
               Dim numericValuesArray() As String = {}
               ' Flattened row-major. With breakPoint1Words 3 and BreakPoint2Count 2, the data
               ' rows "1;2;3" and "4;5;6" become {"1","2","3","4","5","6"}.
               Array.Resize(numericValuesArray, breakPoint1Words * BreakPoint2Count)
               ' Offset into the flat array where the next data row starts. It advances by
               ' breakPoint1Words per row, giving 0, 3, 6 and so on in the example above.
               Dim copied As Integer = 0
               ' Rows are taken in the order Select returns them, and that order decides which
               ' grid row gets which header and values.
               For index As Integer = 0 To importedCalibrationArrayDataRowArray.Length - 1
                  ' Row headers line up one-to-one with the data rows, so header index and grid
                  ' row always come from the same DataRow.
                  rowHeadersArray(index) = CType(importedCalibrationArrayDataRowArray(index).Item("RowHeader"), String)
                  Dim singleNumericValues As String = CType(importedCalibrationArrayDataRowArray(index).Item("Values"), String)
                  ' ConstrainedCopy takes exactly breakPoint1Words elements. A data row with more
                  ' values loses the extras. A row with fewer values makes the copy throw, and
                  ' because this is outside any Try the import stops there, with earlier writes
                  ' kept.
                  Array.ConstrainedCopy(Split(singleNumericValues, ";"), 0, numericValuesArray, copied, breakPoint1Words)
                  ' Keeps the rows contiguous: row n starts at n times breakPoint1Words.
                  copied += breakPoint1Words
               Next
               'Fine ridimensionamento

               'Scorro tutti gli oggetti
               Dim myCount As Integer = ApplicationState.Calibrations(calEditorIndex).num_oggetti
               ' First matching object receives the whole map.
               For z As Integer = 1 To myCount
                  With ApplicationState.Calibrations(calEditorIndex).OGGETTI_ARRAY(z)

                     'Recupero PARAMETRI
                     Dim currentFactoryName As String = .FactoryName.Trim 'Fa riferimento al FactoryName
                     Dim currentVarName As String = .DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1).Trim 'Fa riferimento al VarName;
                     Dim currentAsapName As String = .ASAPName.Trim

                     'Applicazione calibrazione
                     If (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.FactoryName) Then
                        ' A FactoryName match sends the axis, row headers and flat data together
                        ' to SetObjectCalibrationValues.
                        If importedCalibrationFacoryName <> "" And currentFactoryName = importedCalibrationFacoryName Then
                           'Mappa
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.varName) Then
                        If importedCalibrationVarName <> "" And currentVarName = importedCalibrationVarName Then
                           'Mappa
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     ElseIf (visualKeyEnum = TalvaLor.Calibration.KeyFieldEnum.AsapName) Then
                        If importedCalibrationAsapName <> "" And currentAsapName = importedCalibrationAsapName Then
                           'Mappa
                           SetObjectCalibrationValues(calEditorIndex, z, valuesArray, rowHeadersArray, numericValuesArray)
                           totalValuesCount += 1
                           Exit For
                        End If
                     End If

                  End With

               Next

            End If

         Next

         ' Total of the matched scalar rows, shared axes, curves and maps. Skipped and unmatched
         ' rows are not included.
         Return totalValuesCount

      End Function

      ''' <remarks>
      ''' Applies a vector or a map to the grid
      ''' </remarks>
      Public Sub SetObjectCalibrationValues(ByVal TabMDIIndex As Integer, ByVal Oggetto_in_1based As Integer,
                                            ByVal valuesArray() As String, ByVal rowHeadersArray() As String,
                                            ByVal numericValuesArray() As String)

         ' Zero-based position in the axis arrays, used as the column loop index in most branches.
         ' The grid column is always currentXCount + 1.
         Dim currentXCount As Integer
         Dim currentYCount As Integer
         Dim numericValueIndex As Integer
         Dim crf As Integer

         ' The action depends on .tipo. 60 and 61 get a single data row. The first multi-code
         ' group gets an optional axis row plus one data row. The second multi-code group gets
         ' axes plus a Bp2Count by Bp1Count block. 6, 66, 69, 70 and 71 get no writes, and any
         ' other value also writes nothing. Every case still reaches the refresh at the end.
         With ApplicationState.Calibrations(TabMDIIndex).OGGETTI_ARRAY(Oggetto_in_1based)
            Select Case .tipo
               ' The grid is resized to 1 row by Bp1Count columns before writing, because the
               ' object's size in the imported file can differ from the grid's current layout.
               Case 60, 61
                  'Attenzione rilancio la grid dimensions routine, perchè potrebbe aver cambiato dimensioni nel caso il file
                  'di calibrazione sia diverso da quello corrente
                  StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count,
                              ApplicationState.Calibrations(TabMDIIndex).GridTotRows, ApplicationState.Calibrations(TabMDIIndex).GridTotCols)

                  ' The index is taken once, for data cell (1,1), and reused for every column of
                  ' row 1.
                  numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 1, 1)

                  ' Columns 1 to Bp1Count are always the target, whatever the length of the
                  ' imported array.
                  For currentXCount = 0 To .Bp1Count - 1
                     ' Missing values leave cells unchanged. With Bp1Count 5 and three values,
                     ' columns 1 to 3 are written and columns 4 and 5 keep their old contents.
                     If numericValuesArray.Length > currentXCount Then
                        ' Each text value is turned into a number by
                        ' ValTollerante_BinEsaDecSeparatori before ClampAndWriteValue stores it in
                        ' row 1.
                        CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                1, currentXCount + 1, StringModule.ValTollerante_BinEsaDecSeparatori(numericValuesArray(currentXCount), False), False)
                     End If
                  Next

               ' The same one-row resize as above. What follows depends on whether the object uses
               ' shared axes, virtual breakpoints or a range correction mode.
               Case 2, 4, 7, 62, 64, 67, 72, 74
                  'Attenzione rilancio la grid dimensions routine, perchè potrebbe aver cambiato dimensioni nel caso il file
                  'di calibrazione sia diverso da quello corrente
                  StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count,
                              ApplicationState.Calibrations(TabMDIIndex).GridTotRows, ApplicationState.Calibrations(TabMDIIndex).GridTotCols)

                  ' A shared-axis object gets only its data row written here, because its axis is
                  ' not stored with it. The valuesArray is ignored in this branch.
                  If .ArrayConAssiCondivisi Then
                     'Richiesto come numeric value index il primo numeric value del vettore
                     numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 1, 1)

                     ' Data fill for shared-axis objects: row 1, columns 1 to Bp1Count, up to the
                     ' length of numericValuesArray.
                     For currentXCount = 0 To .Bp1Count - 1
                        If numericValuesArray.Length > currentXCount Then
                           CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                              1, currentXCount + 1, StringModule.ValTollerante_BinEsaDecSeparatori(numericValuesArray(currentXCount), False), False)
                        End If
                     Next

                  Else
                     ' With BpVirtuali set, no axis row is written. Control passes straight to the
                     ' data loop after the End If.
                     If .BpVirtuali Then
                        'La curva mescola il breakpoint orizzontale e verticale
                     Else

                        ' Only mode 0 writes axis values, into row 0, from valuesArray. Modes 1, 2
                        ' and 3, and any other mode, write no axis and keep the existing one.
                        Select Case .RangeCorrectionModeForEquiSpacedBP
                           ' The axis cells use the index for (0,1), which is different from the
                           ' data index used for row 1.
                           Case 0
                              numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 0, 1)

                              For currentXCount = 0 To .Bp1Count - 1
                                 If valuesArray.Length > currentXCount Then
                                    CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                       0, currentXCount + 1, StringModule.ValTollerante_BinEsaDecSeparatori(valuesArray(currentXCount), False), False)
                                 End If
                              Next

                           ' Mode 1 writes no axis, so the file's axis values are dropped for such
                           ' objects.
                           Case 1

                           Case 2

                           Case 3

                        End Select
                     End If

                     ' The data row is written for every non-shared object, whatever the axis
                     ' handling above.
                     For currentXCount = 0 To .Bp1Count - 1
                        ' Fetched again on each column with the same arguments as the shared-axis
                        ' case.
                        numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 1, 1)
                        If numericValuesArray.Length > currentXCount Then
                           CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                   1, currentXCount + 1, StringModule.ValTollerante_BinEsaDecSeparatori(numericValuesArray(currentXCount), False), False)
                        End If
                     Next
                  End If

               ' Two-dimensional objects: the grid is resized to Bp2Count rows by Bp1Count columns
               ' before any write.
               Case 3, 5, 8, 63, 65, 68, 73, 75
                  'Attenzione rilancio la grid dimensions routine, perchè potrebbe aver cambiato dimensioni nel caso il file
                  'di calibrazione sia diverso da quello corrente
                  StartupModule.ContentArray.Dimensioni_vettore_visualizzato(.Bp2Count, .Bp1Count,
                              ApplicationState.Calibrations(TabMDIIndex).GridTotRows, ApplicationState.Calibrations(TabMDIIndex).GridTotCols)
                  ' Virtual breakpoints: no axes are written, only the data block from
                  ' numericValuesArray.
                  If .BpVirtuali Then
                     'Richiesto come numericvalueindex il primo numeric value della matrice/tensore
                     numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 1, 1)
                     ' crf starts at -1 and is incremented before each use, so cell (y, x) reads
                     ' flat index (y-1) times Bp1Count plus (x-1). With Bp1Count 3, cell (2,1)
                     ' reads index 3.
                     crf = -1
                     ' Rows run outermost, which matches the row-major order used to build
                     ' numericValuesArray in the map pass.
                     For currentYCount = 1 To .Bp2Count
                        For currentXCount = 1 To .Bp1Count
                           crf = crf + 1
                           ' A short flat array fills the leading cells in row order and leaves
                           ' the rest unchanged.
                           If numericValuesArray.Length > crf Then
                              CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                   currentYCount, currentXCount, StringModule.ValTollerante_BinEsaDecSeparatori(numericValuesArray(crf), False), False)
                           End If
                        Next
                     Next

                  Else
                     ' Equally spaced objects skip all axis writes and go straight to the data
                     ' block.
                     If Not .Equispaziato Then
                        'MATRICI e TENSORI CON ASSI INDIPENDENTI
                        If Not .ThreeD_type Then

                           ' Non-3D objects with independent axes get both axes, column axis
                           ' first. With shared axes, both axis blocks are skipped.
                           If Not .ArrayConAssiCondivisi Then
                              ' Column-axis cells live in row 0, at columns 1 to Bp1Count.
                              numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 0, 1)
                              For currentXCount = 0 To .Bp1Count - 1
                                 If valuesArray.Length > currentXCount Then
                                    CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                    0, currentXCount + 1, StringModule.ValTollerante_BinEsaDecSeparatori(valuesArray(currentXCount), False), False)
                                 End If
                              Next
                           End If

                           If Not .ArrayConAssiCondivisi Then
                              ' Row-axis cells live in column 0, at rows 1 to Bp2Count, so the
                              ' kind is requested for (1,0).
                              numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 1, 0)
                              ' Curve and shared-axis imports pass an empty rowHeadersArray, so
                              ' for them this loop writes nothing.
                              For currentYCount = 0 To .Bp2Count - 1
                                 If rowHeadersArray.Length > currentYCount Then
                                    CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                    currentYCount + 1, 0, StringModule.ValTollerante_BinEsaDecSeparatori(rowHeadersArray(currentYCount), False), False)
                                 End If
                              Next
                           End If

                        Else

                           ' 3D-type objects get both axes written even when ArrayConAssiCondivisi
                           ' is set.
                           For currentXCount = 0 To .Bp1Count - 1
                              numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 0, 1)
                              If valuesArray.Length > currentXCount Then
                                 CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                 0, currentXCount + 1, StringModule.ValTollerante_BinEsaDecSeparatori(valuesArray(currentXCount), False), False)
                              End If
                           Next

                           ' Row headers go to column 0, one per grid row, in the order the map
                           ' rows were copied.
                           For currentYCount = 0 To .Bp2Count - 1
                              numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 1, 0)
                              If rowHeadersArray.Length > currentYCount Then
                                 CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                 currentYCount + 1, 0, StringModule.ValTollerante_BinEsaDecSeparatori(rowHeadersArray(currentYCount), False), False)
                              End If
                           Next

                        End If
                     End If

                     ' Data block for all non-virtual two-dimensional objects, written after any
                     ' axis writes.
                     numericValueIndex = CalibrationGridModule.GetDimensionKind(TabMDIIndex, Oggetto_in_1based, 1, 1)
                     crf = -1
                     ' The same row-major walk as the virtual branch, so one flat array layout
                     ' serves both.
                     For currentYCount = 1 To .Bp2Count
                        For currentXCount = 1 To .Bp1Count
                           crf = crf + 1
                           If numericValuesArray.Length > crf Then
                              CalibrationGridModule.ClampAndWriteValue(TabMDIIndex, Oggetto_in_1based, numericValueIndex,
                                                   currentYCount, currentXCount, StringModule.ValTollerante_BinEsaDecSeparatori(numericValuesArray(crf), False), False)
                           End If
                        Next
                     Next

                  End If

               ' These types receive no values, but the grid is still refreshed below.
               Case 6, 66, 69, 70, 71

            End Select

            'Aggiornamento grafico
            CalibrationGridModule.StartCalibrationSession(My.Forms.MainForm, TabMDIIndex, Oggetto_in_1based, False)

         End With

      End Sub


      ''' <summary>
      ''' Loads the calibration table associated with the descriptor into the grid
      ''' </summary>
      ''' <param name="myTabMDIIndex"></param>
      ''' <param name="readedFromDevice"></param>
      ''' <param name="ecuCalibrationInfoDataset"></param>
      ''' <returns></returns>
      Public Function LoadCalibrationTable(ByVal myTabMDIIndex As Integer, ByVal readedFromDevice As Boolean,
                                           ByVal ecuCalibrationInfoDataset As DataSet) As Boolean

         ' Byte count of the loaded table. It stays 0 if no extension branch below matches, and in
         ' that case the method still stores 0 sizes and returns True.
         Dim numBytesTabella As Integer = 0
         ' True only when one of the load paths completed. Every failure returns it while it is
         ' still False.
         Dim calibrationLoadedInGridFlag As Boolean = False

         ' Clears the previous table before loading, so when a new table is shorter than the old
         ' one the bytes past its end read as 0.
         For Offset As Integer = 1 To UBound(ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array)
            ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array(Offset) = 0
         Next
         ' Sizes are zeroed first, so an early failure return leaves them at 0.
         ApplicationState.Calibrations(myTabMDIIndex).BasicCalibrationInfo.num_bytes_tabella = 0
         ApplicationState.Calibrations(myTabMDIIndex).BasicCalibrationInfo.num_bytes_tabella_reali = 0

         ' A file load fills the array from file_tabella. A device load only sizes and clears the
         ' array for a later download.
         If Not readedFromDevice Then

            Dim categoryIndexForSrecordRead As Integer
            Dim tableExtensionForSrecordRead As String = ""
            Dim calibrationExtensionForSrecordRead As String = ""

            Select Case ApplicationState.Calibrations(myTabMDIIndex).Requested_Calibration_Category
               Case SoftwareCategory.PARAMETERCALIBRATION
                  calibrationExtensionForSrecordRead = ".DES"
                  categoryIndexForSrecordRead = 1
                  tableExtensionForSrecordRead = ".TAB"
               Case SoftwareCategory.SETUPCALIBRATION
                  calibrationExtensionForSrecordRead = ".CDS"
                  categoryIndexForSrecordRead = 3
                  tableExtensionForSrecordRead = ".ECF"
               Case SoftwareCategory.LEARNCALIBRATION
                  calibrationExtensionForSrecordRead = ".LDS"
                  categoryIndexForSrecordRead = 2
                  tableExtensionForSrecordRead = ".LRN"
               Case SoftwareCategory.CUSTOMCALIBRATION
                  calibrationExtensionForSrecordRead = ".PDS"
                  categoryIndexForSrecordRead = 4
                  tableExtensionForSrecordRead = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(ApplicationState.Calibrations(myTabMDIIndex).descriptorCustomCalibrationExtensionWithStartingDot)
               Case Else
                  calibrationExtensionForSrecordRead = ".DES"
                  categoryIndexForSrecordRead = 1
                  tableExtensionForSrecordRead = ".TAB"
            End Select


            ' The extension is compared exactly with upper-case literals, so the branch taken
            ' depends on the case that FileModule.GetExtension returns.
            Dim tableExtensionWithStartingDot As String = "." & FileModule.GetExtension(ApplicationState.Calibrations(myTabMDIIndex).file_tabella)

            ' CDFX files are parsed by ReadCdfx on the calibration object. The size comes from
            ' num_bytes_descrittore, not from the file length.
            If tableExtensionWithStartingDot = ".CDFX" Then
               Try

                  Dim num_bytes_scritti_macchina As Integer = 0
                  Dim valore_percentuale_download As Integer = 0
                  Dim StartAddress As Integer = 0
                  Dim StopAddress As Integer = 0
                  Dim SubAddress As Integer = 0
                  Dim Buffer() As Byte = {}

                  ' A read failure is swallowed and leaves Buffer empty. ReadCdfx is still called
                  ' and decides the outcome.
                  Try
                     Buffer = System.IO.File.ReadAllBytes(ApplicationState.Calibrations(myTabMDIIndex).file_tabella)
                  Catch ex As Exception
                  End Try

                  ' The counters and addresses are filled by ReadCdfx and are not used after the
                  ' call. A False result returns with sizes left at 0.
                  If ApplicationState.Calibrations(myTabMDIIndex).ReadCdfx(CalibrationSession.IsOnline, StartupModule.DeviceAlterFlag,
                                                      My.Forms.MainForm, ApplicationState.CalibrationEditors(myTabMDIIndex).tutti.Text,
                            myTabMDIIndex, ecuCalibrationInfoDataset, Buffer, True, ApplicationState.PrimaryKeyField,
                            num_bytes_scritti_macchina, valore_percentuale_download,
                            StartAddress, StopAddress, SubAddress) Then
                     numBytesTabella = ApplicationState.Calibrations(myTabMDIIndex).BasicCalibrationInfo.num_bytes_descrittore
                  Else
                     Return calibrationLoadedInGridFlag
                  End If

               Catch ex As Exception
                  ' An unexpected exception is logged and reported as message 2, and the load is
                  ' abandoned.
                  CommonModuleAC.SuperDebugPrint(ex.Message)
                  Dim ex_msg() As String = {}
                  GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 2, ex_msg)
                  Return calibrationLoadedInGridFlag
               End Try

            ElseIf tableExtensionWithStartingDot = ".TABX" OrElse tableExtensionWithStartingDot = ".LRNX" OrElse tableExtensionWithStartingDot = ".ECFX" Then
               ' XML tables hold a CDFA table whose first row carries Base64 Notes text and Base64
               ' table bytes.
               Dim tabDs As New DataSet
               Try
                  Using tableReader As Xml.XmlReader = Xml.XmlReader.Create(ApplicationState.Calibrations(myTabMDIIndex).file_tabella, New Xml.XmlReaderSettings With {.DtdProcessing = Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing})
                     tabDs.ReadXml(tableReader)
                  End Using
                  ' Notes are decoded as UTF-8 before the data. If the data decode then fails, the
                  ' new notes stay set while the method returns False.
                  ApplicationState.Calibrations(myTabMDIIndex).Notes = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(CStr(tabDs.Tables("CDFA").Rows(0)("Notes"))))
                  Dim base64text As String = CType(tabDs.Tables("CDFA").Rows(0)("Data"), String)
                  Dim bytes() As Byte = Convert.FromBase64String(base64text)
                  ' The array only grows, never shrinks. An upper bound of 1023 receiving 2048
                  ' bytes becomes 2047, and ReDim Preserve keeps the zeroed contents.
                  If UBound(ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array) < UBound(bytes) Then
                     ReDim Preserve ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array(UBound(bytes))
                  End If
                  Array.Copy(bytes, ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array, bytes.Length)
                  numBytesTabella = bytes.Length
                  ' The notes controls are made visible only on this path, because only XML tables
                  ' carry notes.
                  ApplicationState.CalibrationEditors(myTabMDIIndex).NOTE_TITOLO.Visible = True
                  ApplicationState.CalibrationEditors(myTabMDIIndex).note_su_tabella_GO.Visible = True

               Catch ex As Exception
                  CommonModuleAC.SuperDebugPrint(ex.Message)
                  Dim ex_msg() As String = {}
                  GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 2, ex_msg)
                  Return calibrationLoadedInGridFlag
               End Try

            ElseIf tableExtensionWithStartingDot = ".TAB" OrElse tableExtensionWithStartingDot = ".LRN" OrElse
                   tableExtensionWithStartingDot = ".ECF" OrElse tableExtensionWithStartingDot =
                       FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(ApplicationState.Calibrations(myTabMDIIndex).descriptorCustomCalibrationExtensionWithStartingDot) Then
               ' Binary or text tables of the category extensions, including the descriptor's
               ' custom extension. The comparison against the custom extension also runs when that
               ' extension is empty.
               Dim CalibrationFilesContent() As Byte = {}
               Dim file_content() As Byte = {} 'Array inizialmente vuoto
               ' A read failure leaves file_content empty. The format check below then receives an
               ' empty array.
               Try
                  file_content = System.IO.File.ReadAllBytes(ApplicationState.Calibrations(myTabMDIIndex).file_tabella)
               Catch ex As Exception
               End Try

               ' If the content is recognised as ASCII or XML, it is converted to a 0-based byte
               ' array. Otherwise the file is read again as raw bytes.
               If ECTCalibrationMethods.CalibrationASCIIFormatOrXML(file_content, System.IO.Path.GetExtension(ApplicationState.Calibrations(myTabMDIIndex).file_tabella), FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(ApplicationState.Calibrations(myTabMDIIndex).descriptorCustomCalibrationExtensionWithStartingDot)) Then
                  ' A failed conversion shows message 2 with no details and returns False.
                  If Not ECTCalibrationMethods.ConvertiTabellaInArrayBase0(file_content, CalibrationFilesContent) Then
                     Dim ex_msg() As String = {}
                     GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 2, ex_msg)
                     Return calibrationLoadedInGridFlag
                  End If
               Else
                  Try
                     ' This second read has its own handler, which passes the exception text to
                     ' message 2.
                     CalibrationFilesContent = System.IO.File.ReadAllBytes(ApplicationState.Calibrations(myTabMDIIndex).file_tabella)
                  Catch ex As Exception
                     CommonModuleAC.SuperDebugPrint(ex.Message)
                     Dim ex_msg(0) As String
                     ex_msg(0) = ex.Message
                     GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 2, ex_msg)
                     Return calibrationLoadedInGridFlag
                  End Try
               End If

               ' The array is grown to the table length, as for the XML case. Bytes past the table
               ' keep the zeros written above.
               If UBound(ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array) < UBound(CalibrationFilesContent) Then
                  ReDim Preserve ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array(UBound(CalibrationFilesContent))
               End If
               Array.Copy(CalibrationFilesContent, ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array, CalibrationFilesContent.Length)
               numBytesTabella = CalibrationFilesContent.Length

            ElseIf tableExtensionWithStartingDot = ".BIN" Then
               ' Raw binary copy. Unlike the other branches, a read failure here is not caught and
               ' reaches the caller.
               Dim legacyVettore() As Byte = My.Computer.FileSystem.ReadAllBytes(ApplicationState.Calibrations(myTabMDIIndex).file_tabella)
               ' Equal to the array length. An empty file gives UBound -1, so lenBytes is 0 and
               ' nothing is copied.
               Dim lenBytes As Integer = (UBound(legacyVettore)) + 1

               If UBound(ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array) < (lenBytes - 1) Then
                  ReDim Preserve ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array(lenBytes - 1)
               End If
               Array.Copy(legacyVettore, ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array, legacyVettore.Length)
               numBytesTabella = legacyVettore.Length

            ElseIf tableExtensionWithStartingDot = ".S19" OrElse tableExtensionWithStartingDot = ".S28" OrElse tableExtensionWithStartingDot = ".S37" Then
               'convert original srecord file in binary file with original addresses

               Dim OGDateTimeString As String = ""
               ' Receives the converted image of the S-record file, starting from the base address
               ' that the user selects.
               Dim OGSrecArray() As Byte = {}
               Dim Ltop As Integer
               Dim LBase As ULong
               Dim LRset As ULong
               Dim addressFormat As Byte
               Dim open_option As Boolean

               ' The user picks the memory area in a list dialog. Of its outputs, only LBase and
               ' LRset are used below.
               If CalibrationGridModule.SelectSrecordCalibration(myTabMDIIndex, MenuTextHelper.GetMenuItemText("frmListaIndirizziAreaSrecord", "CALIBRATIONLIST_IN_TITLE", Nothing),
                    ApplicationState.Calibrations(myTabMDIIndex).default_Calibration_Category,
                    ApplicationState.Calibrations(myTabMDIIndex).descriptorCustomCalibrationExtensionWithStartingDot,
                    Ltop, LBase, LRset, addressFormat, open_option, False, False, True) Then
                  ' Read with its own handler. A failure shows message 225 and abandons the load.
                  Dim file_content() As Byte = {}
                  Try
                     file_content = My.Computer.FileSystem.ReadAllBytes(ApplicationState.Calibrations(myTabMDIIndex).file_tabella)
                  Catch ex As Exception
                     Dim ex_msg(0) As String
                     ex_msg(0) = OGDateTimeString
                     GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 225, ex_msg)
                     Return calibrationLoadedInGridFlag
                  End Try

                  ' A non-zero result from ConvertiDaSrecord means failure. CUInt throws if LBase
                  ' or LRset exceed the UInteger range.
                  If ECTCalibrationMethods.ConvertiDaSrecord(file_content, OGSrecArray, OGDateTimeString, CUInt(LBase), CUInt(LRset)) <> 0 Then
                     Dim ex_msg(0) As String
                     ex_msg(0) = OGDateTimeString
                     GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 225, ex_msg)
                     Return calibrationLoadedInGridFlag
                  End If

               Else
                  ' Leaving the selection shows message 226 only when open_option came back False.
                  ' Either way the load returns False.
                  If Not open_option Then
                     Dim ex_msg(0) As String
                     ex_msg(0) = OGDateTimeString
                     GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Critical, 226, ex_msg)
                  End If
                  Return calibrationLoadedInGridFlag

               End If

               ' Same copy rule as the binary branch: grow if needed, then copy the whole image.
               Dim lenBytes As Integer = (UBound(OGSrecArray)) + 1

               If UBound(ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array) < (lenBytes - 1) Then
                  ReDim Preserve ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array(lenBytes - 1)
               End If
               Array.Copy(OGSrecArray, ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array, OGSrecArray.Length)
               numBytesTabella = OGSrecArray.Length

            End If

            ' A file load sets both sizes equal. The real size can differ only when a device
            ' download changes it later.
            ApplicationState.Calibrations(myTabMDIIndex).BasicCalibrationInfo.num_bytes_tabella = numBytesTabella
            ApplicationState.Calibrations(myTabMDIIndex).BasicCalibrationInfo.num_bytes_tabella_reali = numBytesTabella

            ' Reached by every extension branch that did not return early, including an extension
            ' that matched no branch.
            calibrationLoadedInGridFlag = True
         Else
            'DEVE PRELEVARE LA TABELLA DAL DEVICE
            numBytesTabella = CalibrationTreeBuilder.GetNextFreeByteOffset(ecuCalibrationInfoDataset, StringModule.DesNormalizzaNomeC(ApplicationState.Calibrations(myTabMDIIndex).descriptorName), myTabMDIIndex)

            'ridimensiono l'array delle grandezze
            If UBound(ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array) < (numBytesTabella - 1) Then
               ' The device path takes its size from GetNextFreeByteOffset for the normalised
               ' descriptor name, so the array is large enough before the download fills it.
               ReDim Preserve ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array(numBytesTabella - 1)
            End If
            ' Clears the whole array, not just the table part, because no bytes have been read
            ' from the device yet.
            Array.Clear(ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array, 0, ApplicationState.Calibrations(myTabMDIIndex).Calibration_0based_Array.Length)

            ApplicationState.Calibrations(myTabMDIIndex).BasicCalibrationInfo.num_bytes_tabella = numBytesTabella
            ApplicationState.Calibrations(myTabMDIIndex).BasicCalibrationInfo.num_bytes_tabella_reali = numBytesTabella

            calibrationLoadedInGridFlag = True

         End If
         ' False only when one of the file branches above returned early.
         Return calibrationLoadedInGridFlag
      End Function

      ''' <summary>
      ''' Lets the user choose the descriptor of the current calibration
      ''' </summary>
      ''' <param name="currentDataSet"></param>
      ''' <param name="myTabMDIIndex"></param>
      ''' <param name="openDescriptorFlag"></param>
      ''' <param name="specialProcessingFlag"></param>
      ''' <returns></returns>
      Public Function EditCalibrationDescriptor(ByRef currentDataSet As DataSet,
                                                ByVal myTabMDIIndex As Integer, ByVal openDescriptorFlag As Boolean,
                                                ByRef specialProcessingFlag As Boolean) As Boolean

         ' Set to True only when the user confirms a descriptor. The caller uses it as a reload
         ' signal.
         Dim calibrationLoadedInGridFlag As Boolean = False
         Dim xmlDescriptorName As String = ""
         Dim xmlNotes As String = ""
         Dim xmlCustomCalibrationExtension As String = ""

         ' View and export targets are refreshed before the openDescriptorFlag check, so even a
         ' call that returns False at once updates them.
         CalibrationGridModule.SetArrayCalibrationView(myTabMDIIndex, False)
         CalibrationGridModule.RefreshExportTargets()

         ' Returns before the editor Refresh below.
         If Not openDescriptorFlag Then
            Return False
         End If

         ' The current descriptor name is passed as the ID filter, so only that descriptor of the
         ' default category can be selected.
         If SelectCalibrationDescriptor(ApplicationState.Calibrations(myTabMDIIndex).default_Calibration_Category, xmlDescriptorName, xmlNotes, xmlCustomCalibrationExtension, currentDataSet, myTabMDIIndex, ApplicationState.Calibrations(myTabMDIIndex).descriptorName) = DialogResult.OK Then
            ApplicationState.Calibrations(myTabMDIIndex).descriptorName = xmlDescriptorName
            ApplicationState.Calibrations(myTabMDIIndex).descriptorNotes = xmlNotes
            ' The stored extension is normalised as it is stored, which keeps later comparisons
            ' such as those in LoadCalibrationTable consistent.
            ApplicationState.Calibrations(myTabMDIIndex).descriptorCustomCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(xmlCustomCalibrationExtension)

            ' Only ever set to True. The caller must start it as False to tell a confirmation from
            ' no change.
            specialProcessingFlag = True
            calibrationLoadedInGridFlag = True
         End If

         ApplicationState.CalibrationEditors(myTabMDIIndex).Refresh()

         Return calibrationLoadedInGridFlag
      End Function

      ''' <summary>
      ''' Reads the descriptor of the calibration read from the device
      ''' </summary>
      ''' <param name="dataSet4Tables"></param>
      ''' <param name="calEditorIndex"></param>
      ''' <returns></returns>
      Public Function ReadCalibrationDescriptor(ByRef dataSet4Tables As DataSet, ByVal calEditorIndex As Integer) As Boolean
         ' Result of loading the descriptor from the device. It can become False again after a
         ' failed table download.
         Dim descriptorLoadedFlag As Boolean = False
         Dim currentObjectDescriptor As New OggettoDescrittoreClassFromDatabase
         Dim descriptorSection As String = ""

         ' Clears the file path and marks the calibration loaded before the read, so the window
         ' name set next reflects a device-sourced table.
         ApplicationState.Calibrations(calEditorIndex).file_tabella = ""
         ApplicationState.Calibrations(calEditorIndex).CalibrazioneCaricata = True
         CalibrationGridModule.SetCalibrationWindowNameSetup(calEditorIndex)

         ' Wait cursor for the descriptor read. The previous cursor is restored once the read and
         ' size check are done.
         Dim currentCursor As Cursor = Cursor.Current
         Cursor.Current = Cursors.WaitCursor

         Dim ricevuto_srecord As Boolean

         If ECTCalibrationMethods.CalibrazioniValide(dataSet4Tables) Then
            ' Finds the CalibrationTypes row whose ID equals the normalised descriptor name. When
            ' no row matches, the descriptor is not read and the failure path runs.
            Dim currentSelectionType() As DataRow = dataSet4Tables.Tables("CalibrationTypes").Select("ID = '" & StringModule.DesNormalizzaNomeC(ApplicationState.Calibrations(calEditorIndex).descriptorName) & "'")

            If currentSelectionType.Length > 0 Then
               Dim typeAddress As String = CType(currentSelectionType(0).Item("Address"), String)
               ' ricevuto_srecord keeps the descriptor-read result. It decides between the success
               ' path and the reset path below.
               ricevuto_srecord = ApplicationState.Calibrations(calEditorIndex).Leggi_descrittore_dtb(CalibrationSession.IsOnline, StartupModule.DeviceAlterFlag, My.Forms.MainForm, ApplicationState.CalibrationEditors(calEditorIndex).tutti.Text, dataSet4Tables, StringModule.DesNormalizzaNomeC(ApplicationState.Calibrations(calEditorIndex).descriptorName), calEditorIndex, False)

               ' Checked only when a memory size is known. A descriptor larger than the memory is
               ' rejected even if it was read.
               If ApplicationState.Calibrations(calEditorIndex).memorySize > 0 Then
                  If ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore > ApplicationState.Calibrations(calEditorIndex).memorySize Then
                     Dim msg_home(1) As String
                     ' Str puts a leading space before positive numbers and Trim removes it. Sizes
                     ' 4096 and 2048 therefore give the parameters {"4096", "2048"} for message
                     ' 40.
                     msg_home(0) = Trim(Str(ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore))
                     msg_home(1) = Trim(Str(ApplicationState.Calibrations(calEditorIndex).memorySize))
                     GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 40, msg_home)
                     ricevuto_srecord = False
                  End If
               End If
            End If
         End If

         Cursor.Current = currentCursor

         Dim checksumStartIndex As Integer
         Dim checksumValue As Integer

         If ricevuto_srecord Then
            ' The local descriptorSection is never assigned, so any previous section text is
            ' cleared here.
            ApplicationState.Calibrations(calEditorIndex).descriptorSection = descriptorSection
            ApplicationState.Calibrations(calEditorIndex).confronto_svalidato = False
            ApplicationState.SetTableModified(calEditorIndex, False)
            CalibrationGridModule.RefreshNameAndDateView(calEditorIndex)
            ' The name and notes controls are enabled only when the table is not read-only.
            ApplicationState.CalibrationEditors(calEditorIndex).ModificaNomeEData.Enabled = Not ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ReadOnlyFlag
            ApplicationState.CalibrationEditors(calEditorIndex).note_su_tabella_GO.Enabled = Not ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ReadOnlyFlag
            CalibrationGridModule.SetArrayCalibrationView(calEditorIndex, False)
            CalibrationGridModule.RefreshExportTargets()
            descriptorLoadedFlag = True

            ' For TabelType 1, bytes 0 to num_bytes_tabella - 1 are downloaded in chunks of at
            ' most MaxDownloadBuffer. If the download fails, the method shows message 85 and
            ' returns False, but the checksum and tree steps below still run.
            If ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.TabelType = 1 Then
               If CalibrationGridModule.DownloadCalibrationRange(calEditorIndex, 0, ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella - 1, ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                  ' Marks the calibration and every object as read, so later access does not
                  ' download them again.
                  ApplicationState.Calibrations(calEditorIndex).GiaLettaTutta = True
                  CalibrationGridModule.MarkAllObjectsRead(calEditorIndex)
                  ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella_reali = ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella
                  ' Compares the descriptor name with the descriptors reported by the ECU for the
                  ' current memory index. A mismatch shows a notice and does not stop the load.
                  ValidateDescriptorName(calEditorIndex, ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex)
               Else
                  descriptorLoadedFlag = False
                  GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 85, Nothing)
               End If
            End If

            Dim checksumObject As New OggettoDescrittoreClassFromDatabase
            ' The checksum is read with the last argument True and then shown. This runs on every
            ' successful descriptor read.
            CalibrationGridModule.ReadChecksum(calEditorIndex, checksumObject, checksumStartIndex, checksumValue, True)
            CalibrationGridModule.ShowChecksumLabel(calEditorIndex, checksumObject, checksumValue)

            'Se il device è gia caricato lo riattivo subito
            If Not ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato And ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella_reali > 0 Then
               ' The tree is built once per load: only when it is not already flagged as built and
               ' the table has real bytes.
               ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = True
               CalibrationTreeBuilder.RebuildGroupTree(calEditorIndex)
            End If
         Else
            ' On failure the table bytes are cleared before the view reset, so no stale data from
            ' a previous calibration remains visible.
            Array.Clear(ApplicationState.Calibrations(calEditorIndex).Calibration_0based_Array, 0, ApplicationState.Calibrations(calEditorIndex).Calibration_0based_Array.Length)
            ResetCalibrationView(calEditorIndex)
         End If

         ' Menus are refreshed on both paths so they reflect the new loaded or unloaded state.
         ComparisonModule.RefreshCalibrationMenus(False)

         If Not descriptorLoadedFlag Then
            ' Also cleared after a failed download, even when the tree was rebuilt above, so the
            ' next successful load builds it again.
            ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = False
         Else
            MenuTextHelper.ApplyMenuText(ApplicationState.CalibrationEditors(calEditorIndex), ApplicationState.CalibrationEditors(calEditorIndex).GRANDEZZE)
         End If

         Return descriptorLoadedFlag
      End Function

      ''' <remarks>
      ''' Opens a calibration file, asking the user for it when no file name is given
      ''' </remarks>
      Public Function OpenCalibrationFile(ByVal calEditorIndex As Integer, ByVal parametersFolderPath As String, ByVal aggiornamento_automatico_in_corso As Boolean,
                                          Optional ByVal assignedFileName As String = "") As Boolean
         ' True only when FinishCalibrationLoad succeeds, on either the automatic path or the file
         ' path.
         Dim dth_letto As Boolean = False

         ' Cleared at the start. Only a complete load sets it again, through
         ' FinishCalibrationLoad.
         ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = False

         Dim defaultCalibrationCategory As SoftwareCategory = ApplicationState.Calibrations(calEditorIndex).default_Calibration_Category
         Dim currentDescriptorNotes As String = ApplicationState.Calibrations(calEditorIndex).descriptorNotes
         Dim currentDescriptorCustomCalibrationExtensionWithStartingDot As String = ApplicationState.Calibrations(calEditorIndex).descriptorCustomCalibrationExtensionWithStartingDot
         ' For the custom category with no extension yet, the notes and default extension are
         ' loaded first, because the dialog filter below is built from that extension.
         If defaultCalibrationCategory = SoftwareCategory.CUSTOMCALIBRATION And currentDescriptorCustomCalibrationExtensionWithStartingDot = "" Then
            CalibrationGridModule.LoadDescriptorNotesAndDefaultExtension(calEditorIndex, defaultCalibrationCategory, parametersFolderPath,
                                                                 currentDescriptorNotes, currentDescriptorCustomCalibrationExtensionWithStartingDot)
            ApplicationState.Calibrations(calEditorIndex).descriptorNotes = currentDescriptorNotes
            ApplicationState.Calibrations(calEditorIndex).descriptorCustomCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(currentDescriptorCustomCalibrationExtensionWithStartingDot)
         End If

         Dim titleROW As String = MenuTextHelper.GetOpenFileCommandText("OPEN_XCALIBRATION_TITLE", "STANDARD_OPEN")
         Dim myFileExtensionWithStartingDot As String = ""
         Dim filtroOpenDialog As String = ""
         ' Fills the default extension and the filter text for the requested category.
         GetCalibrationFileFilter(calEditorIndex, myFileExtensionWithStartingDot, filtroOpenDialog)

         Dim numeroDeviceCorrente As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName)
         ' The S-record filter is offered only when GetDevice_ChildrenCount returns a negative
         ' count for the current device.
         Dim addSrecordFilter As Boolean = ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.GetDevice_ChildrenCount(numeroDeviceCorrente) < 0

         ' The extra binary filter from LorneNex is always appended, after the category filters.
         filtroOpenDialog = filtroOpenDialog & LorneNex.filtroAltreCalibrazioniBin
         If addSrecordFilter Then filtroOpenDialog = filtroOpenDialog & LorneNex.filtroAltreCalibrazioniSxx_Open

         Dim categoryName As String = "Editor"
         ' The key includes the category's numeric value, so each category remembers its own last
         ' extension. A category whose value is 3 reads "DefaultEXT3".
         Dim defaultExtension As String = "DefaultEXT" & CStr(CByte(ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category)).Trim
         Dim fileName As String
         Dim dontShowListBoxOrDevices As Boolean = False
         fileName = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.SettingsFilePath, categoryName, defaultExtension, dontShowListBoxOrDevices)

         If fileName <> "" Then
            ' The remembered extension becomes the default only if it appears in the filter text.
            ' A saved ".TABX" is ignored while XmlFiltersEnabled is False. The test is a substring
            ' match.
            If filtroOpenDialog.Contains(fileName) Then
               myFileExtensionWithStartingDot = fileName
            End If
         End If

         ' Folder last recorded by LoadCalibrationDatabase. It becomes the dialog's starting
         ' directory.
         Dim dirTrovata As String = ApplicationState.Calibrations(calEditorIndex).DIRTROVATA_EDITOR

         Dim descriptorReadFlag As Boolean

         ' Automatic mode shows no dialog. The flag is also passed on as readedFromDevice, so
         ' LoadCalibrationTable sizes the table for a device read instead of reading a file.
         If aggiornamento_automatico_in_corso Then
            Dim calibrationFileName As String = ""
            Dim distinctDataSet As New DataSet
            Dim calibrationFilePath As String = ""
            If LoadCalibrationDatabase(calEditorIndex, calibrationFilePath, descriptorReadFlag, calibrationFileName, distinctDataSet, aggiornamento_automatico_in_corso, parametersFolderPath) Then
               ' The device description and ELF name are stored only after the database load
               ' succeeds and before the table is loaded.
               ApplicationState.Calibrations(calEditorIndex).device_selezionato_descrizione_IDSymbol = ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.GetDevice_Description(numeroDeviceCorrente)
               ApplicationState.Calibrations(calEditorIndex).device_selezionato_nomeELF = UCase(Trim(CType(ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(numeroDeviceCorrente)("ELFName"), String))).ToUpper
               If FinishCalibrationLoad(calEditorIndex, descriptorReadFlag, calibrationFileName, distinctDataSet, aggiornamento_automatico_in_corso) Then
                  dth_letto = True
               End If
            Else
               ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = False
            End If

            ' The dataset is used only for this load and is disposed whether or not the load
            ' worked.
            distinctDataSet.Dispose()
         Else

            ' The dialog is shown only when the caller gave no file name. A cancelled dialog
            ' leaves the name empty and nothing is loaded.
            If assignedFileName = "" Then
               My.Forms.MainForm.FiledialogOpen.InitialDirectory = dirTrovata
               My.Forms.MainForm.FiledialogOpen.FileName = "*" & myFileExtensionWithStartingDot
               My.Forms.MainForm.FiledialogOpen.Title = titleROW
               My.Forms.MainForm.FiledialogOpen.DefaultExt = Replace(myFileExtensionWithStartingDot, ".", "")
               My.Forms.MainForm.FiledialogOpen.Filter = filtroOpenDialog
               My.Forms.MainForm.FiledialogOpen.CheckFileExists = True
               My.Forms.MainForm.FiledialogOpen.RestoreDirectory = True
               Dim tempFileDialogOpenFlag As Boolean = CalibrationHelpers.IsFileDialogOpen
               ' The shared flag is raised while the dialog is open and then restored to its
               ' earlier value, so nested callers see what they set.
               CalibrationHelpers.IsFileDialogOpen = True

               If My.Forms.MainForm.FiledialogOpen.ShowDialog(My.Forms.MainForm) = DialogResult.OK Then
                  assignedFileName = My.Forms.MainForm.FiledialogOpen.FileName
               End If

               CalibrationHelpers.IsFileDialogOpen = tempFileDialogOpenFlag
               My.Forms.MainForm.FiledialogOpen.CheckFileExists = True
            End If

            If assignedFileName <> "" Then

               Dim fileEsistente As Boolean = False
               ' Only a caller-supplied name can be missing, because the dialog requires an
               ' existing file. On Yes, creating and deleting the file checks that the path is
               ' writable, and the load then continues in automatic mode.
               If Not IO.File.Exists(assignedFileName) Then
                  Dim ex_msg(0) As String
                  ex_msg(0) = assignedFileName
                  Dim result_imager As MsgBoxResult = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo, 35, ex_msg)
                  If result_imager = MsgBoxResult.Yes Then
                     Try
                        IO.File.WriteAllText(assignedFileName, "")
                        IO.File.Delete(assignedFileName)
                        aggiornamento_automatico_in_corso = True
                        fileEsistente = True
                     Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                        Dim ex_msg1(0) As String
                        ex_msg1(0) = assignedFileName
                        ' If the path cannot be written, message 224 is shown and fileEsistente
                        ' stays False, so no load happens.
                        GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 224, ex_msg1)
                     End Try
                  End If
               Else
                  fileEsistente = True
               End If


               If fileEsistente Then
                  Dim calibrationFileName As String = ""
                  Dim distinctDataSet As New DataSet
                  ' In automatic mode, the existence check inside LoadCalibrationDatabase is
                  ' skipped, which lets the deleted test file pass.
                  If LoadCalibrationDatabase(calEditorIndex, assignedFileName, descriptorReadFlag, calibrationFileName, distinctDataSet, aggiornamento_automatico_in_corso, parametersFolderPath) Then
                     ApplicationState.Calibrations(calEditorIndex).device_selezionato_descrizione_IDSymbol = ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.GetDevice_Description(numeroDeviceCorrente)
                     ApplicationState.Calibrations(calEditorIndex).device_selezionato_nomeELF = UCase(Trim(CType(ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.deviceListDataSet.Tables("Devices").Rows(numeroDeviceCorrente)("ELFName"), String))).ToUpper
                     If FinishCalibrationLoad(calEditorIndex, descriptorReadFlag, calibrationFileName, distinctDataSet, aggiornamento_automatico_in_corso) Then
                        dontShowListBoxOrDevices = False
                        ' The extension is remembered for the next dialog only after a complete
                        ' load, stored upper-case under the category's DefaultEXT key.
                        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.SettingsFilePath, "Editor",
                                                                    "DefaultEXT" & CStr(CByte(ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category)).Trim,
                                                                    IO.Path.GetExtension(assignedFileName).ToUpper, dontShowListBoxOrDevices, False)
                        dth_letto = True
                     End If
                  Else
                     ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = False
                  End If

                  distinctDataSet.Dispose()
               Else
                  ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = False
               End If
            End If

         End If

         ' The read-only flag is cleared on every exit, whether or not the load succeeded.
         ' UpdateReadOnlyState is not called here.
         ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ReadOnlyFlag = False

         Return dth_letto

      End Function

      ''' <remarks>
      ''' Default extension and open dialog filter for the requested calibration category
      ''' </remarks>
      Private Sub GetCalibrationFileFilter(ByVal calEditorIndex As Integer, ByRef defaultExtensionWithStartingDot As String, ByRef openDialogFilter As String)
         ' The filter uses FileDialog syntax: description and pattern pairs separated by "|". With
         ' XmlFiltersEnabled, the parameter category gives "Main calib. File (*.TAB)|*.TAB|XML
         ' Main calib. file (*.TABX)|*.TABX".
         Select Case ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category
            Case SoftwareCategory.PARAMETERCALIBRATION
               defaultExtensionWithStartingDot = ".TAB"
               openDialogFilter = "Main calib. File (*.TAB)|*.TAB"
               If XmlFiltersEnabled Then openDialogFilter = openDialogFilter & "|XML Main calib. file (*.TABX)|*.TABX"
            Case SoftwareCategory.SETUPCALIBRATION
               defaultExtensionWithStartingDot = ".ECF"
               openDialogFilter = "Setup calib. file (*.ECF)|*.ECF"
               If XmlFiltersEnabled Then openDialogFilter = openDialogFilter & "|XML Setup calib. file (*.ECFX)|*.ECFX"
            Case SoftwareCategory.LEARNCALIBRATION
               defaultExtensionWithStartingDot = ".LRN"
               openDialogFilter = "Learn calib. file (*.LRN)|*.LRN"
               If XmlFiltersEnabled Then openDialogFilter = openDialogFilter & "|XML Learn calib. file (*.LRNX)|*.LRNX"
            Case SoftwareCategory.CUSTOMCALIBRATION
               ' The custom extension is trimmed and normalised before use, so the pattern and the
               ' default share the same form.
               Dim customExtension As String = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(ApplicationState.Calibrations(calEditorIndex).descriptorCustomCalibrationExtensionWithStartingDot.Trim)
               defaultExtensionWithStartingDot = customExtension
               openDialogFilter = "Custom calib. file (*" & customExtension & ")|*" & customExtension
            Case Else
               defaultExtensionWithStartingDot = ".TAB"
               openDialogFilter = "Main calib. File (*.TAB)|*.TAB"
               If XmlFiltersEnabled Then openDialogFilter = openDialogFilter & "|XML Main calib. file (*.TABX)|*.TABX"
         End Select
      End Sub

      ''' <summary>
      ''' Copies the table's ReadOnlyFlag onto the four value-entry controls. It has to be called
      ''' again after the flag changes for the controls to follow.
      ''' </summary>
      Public Sub UpdateReadOnlyState(ByVal calEditorIndex As Integer)
         ApplicationState.CalibrationEditors(calEditorIndex).Valore_input_diretto.ReadOnly = ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ReadOnlyFlag
         ApplicationState.CalibrationEditors(calEditorIndex).correzione_assoluta_valore.ReadOnly = ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ReadOnlyFlag
         ApplicationState.CalibrationEditors(calEditorIndex).correzione_percentuale_valore.ReadOnly = ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ReadOnlyFlag
         ApplicationState.CalibrationEditors(calEditorIndex).BP3D_TEXT.ReadOnly = ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ReadOnlyFlag
      End Sub

      ''' <remarks>
      ''' Resets the calibration session and the editor view
      ''' </remarks>
      Public Sub ResetCalibrationView(ByVal calEditorIndex As Integer)
         ' Returns the editor to the empty state. FinishCalibrationLoad and
         ' ReadCalibrationDescriptor call it when a load fails, and it clears both the calibration
         ' state and the labels, menus and layout that show it.
         ApplicationState.CalibrationEditors(calEditorIndex).clonemenu_Separator.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).Clonemenu2.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).DEVICESCELTO.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).INFOTABELLACARICATA.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).DeviceName.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).DESCRITTORE_LABEL.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).dimdescriptor.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).CalibrationIndex.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).NOTE_TITOLO.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).note_su_tabella_GO.Visible = False
         ApplicationState.Calibrations(calEditorIndex).Notes = ""
         ApplicationState.CalibrationEditors(calEditorIndex).Notes.Text = ""
         ApplicationState.Calibrations(calEditorIndex).ChartVar_ValidAnimationPoint = False
         ApplicationState.Calibrations(calEditorIndex).Vettoreflag = False
         ApplicationState.Calibrations(calEditorIndex).VisualizzazioneGrid = False
         ApplicationState.Calibrations(calEditorIndex).Visualizzazione2d = False
         ApplicationState.Calibrations(calEditorIndex).Visualizzazione3d = False
         ' -1 means no group is selected, so no group stays highlighted after the tree is cleared.
         ApplicationState.Calibrations(calEditorIndex).currentGroup = -1
         ApplicationState.Calibrations(calEditorIndex).SessionDataLocalCopy.Initialize()
         ApplicationState.Calibrations(calEditorIndex).StatoDatiModificati = False
         ApplicationState.Calibrations(calEditorIndex).indice_oggetto = 0
         ApplicationState.Calibrations(calEditorIndex).MEMO_indice_oggetto_modificato = 0
         ApplicationState.Calibrations(calEditorIndex).aggiornamento_lista_tabelle_in_corso = False
         ApplicationState.Calibrations(calEditorIndex).NewToBeSaved = False
         ' NewToBeSaved was just cleared, so the save menu ends up enabled.
         ApplicationState.CalibrationEditors(calEditorIndex).Savetofilemenu2.Enabled = Not ApplicationState.Calibrations(calEditorIndex).NewToBeSaved
         ApplicationState.Calibrations(calEditorIndex).num_gruppi = 0
         ' With num_oggetti at 0, the object scans in ApplyCalibrationValues run no iterations
         ' until a descriptor is loaded again.
         ApplicationState.Calibrations(calEditorIndex).num_oggetti = 0
         ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella = 0
         ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella_reali = 0
         ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore = 0
         ApplicationState.Calibrations(calEditorIndex).memorySize = 0
         ' The history list is emptied, so no undo entry refers to the old table.
         Array.Resize(ApplicationState.Calibrations(calEditorIndex).historys, 0)
         ApplicationState.SetTableModified(calEditorIndex, False)
         ApplicationState.Calibrations(calEditorIndex).file_tabella = ""
         ' Cleared before the window name is set and before UpdateSizeLabels runs below, so both
         ' show the unloaded state.
         ApplicationState.Calibrations(calEditorIndex).CalibrazioneCaricata = False
         CalibrationGridModule.SetCalibrationWindowNameSetup(calEditorIndex)
         CalibrationGridModule.MarkAllObjectsUnread(calEditorIndex)
         ApplicationState.Calibrations(calEditorIndex).GiaLettaTutta = False
         ApplicationState.Calibrations(calEditorIndex).CalibrationEditingGUID = ""
         ApplicationState.Calibrations(calEditorIndex).descriptorName = ""
         ApplicationState.Calibrations(calEditorIndex).descriptorNotes = ""
         ApplicationState.Calibrations(calEditorIndex).descriptorSection = ""
         ApplicationState.Calibrations(calEditorIndex).descriptorCustomCalibrationExtensionWithStartingDot = ""
         ' A negative memory index is lifted to 0. A positive index is kept for the next load.
         If ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex < 0 Then ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = 0
         ' ReDim Preserve on Nothing creates a one-element array, so later code can index element
         ' 0.
         If ApplicationState.Calibrations(calEditorIndex).CategoryAndExtCalibration1BasedArray Is Nothing Then
            ReDim Preserve ApplicationState.Calibrations(calEditorIndex).CategoryAndExtCalibration1BasedArray(0)
         End If
         ApplicationState.CalibrationEditors(calEditorIndex).FixArrays.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).IllegalName.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).EditorToolTip.SetToolTip(ApplicationState.CalibrationEditors(calEditorIndex).IllegalName, "")
         ApplicationState.CalibrationEditors(calEditorIndex).NOME_TITOLO.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).DATA_TITOLO.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).DATA_LABEL.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).ModificaNomeEData.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).DATA_LABEL.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).DESCRITTORE_LABEL.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).EditorToolTip.SetToolTip(ApplicationState.CalibrationEditors(calEditorIndex).DESCRITTORE_LABEL, "")
         ApplicationState.CalibrationEditors(calEditorIndex).ModificaNomeEData.Enabled = False
         ApplicationState.CalibrationEditors(calEditorIndex).note_su_tabella_GO.Enabled = False
         ApplicationState.CalibrationEditors(calEditorIndex).CHECKSUM_LABEL.Text = ""
         ApplicationState.CalibrationEditors(calEditorIndex).CHECKSUM_LABEL0.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).CHECKSUM_LABEL.Visible = False
         ' Runs after CalibrazioneCaricata is cleared, so the size labels are blanked and their
         ' colours reset.
         UpdateSizeLabels(calEditorIndex)
         ' Cleared before the nodes are disposed, so the next successful load rebuilds the tree.
         ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = False
         ' The nodes are disposed and cleared, so no node of the previous descriptor stays
         ' alive.
         ApplicationState.CalibrationEditors(calEditorIndex).ElencoGruppiEOggettiTreeDEV.ClearAndDisposeAllNodes()
         ApplicationState.CalibrationEditors(calEditorIndex).ElencoGruppiEOggettiTreeDEV.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).MainSplitContainer1.Panel2Collapsed = True
         ApplicationState.CalibrationEditors(calEditorIndex).SplitGridE2D.Panel2Collapsed = True
         ApplicationState.CalibrationEditors(calEditorIndex).SplitGridE3d.Panel2Collapsed = True
         ApplicationState.CalibrationEditors(calEditorIndex).GRANDEZZE.Text = ""
         ' Collapses the third row of the main layout to zero height.
         ApplicationState.CalibrationEditors(calEditorIndex).ContenitorePrincipale.RowStyles(2).Height = 0.0F
         ' Switches back to the GENERALE tab, so no object-specific page stays open.
         ApplicationState.CalibrationEditors(calEditorIndex).PARTI.SelectedTab = ApplicationState.CalibrationEditors(calEditorIndex).PARTI.TabPages("GENERALE")
         CalibrationGridModule.SetArrayCalibrationView(calEditorIndex, False)
         CalibrationGridModule.RefreshExportTargets()
         ApplicationState.CalibrationEditors(calEditorIndex).Grid_Filter.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).SplitGridE2D.Panel1Collapsed = False
         ApplicationState.CalibrationEditors(calEditorIndex).SplitGridE3d.Panel1Collapsed = False
         ApplicationState.CalibrationEditors(calEditorIndex).SplitGridE2D.Panel2Collapsed = True
         ApplicationState.CalibrationEditors(calEditorIndex).SplitGridE3d.Panel2Collapsed = True
         ApplicationState.CalibrationEditors(calEditorIndex).vback_Separator.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).Vback.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).VerificaVisiblityRicerca()
         ApplicationState.CalibrationEditors(calEditorIndex).modificamenu_separator.Visible = False
         ApplicationState.CalibrationEditors(calEditorIndex).modificamenu.Visible = False
         ' Clears the grid cells after the layout reset so no old values remain visible.
         CalibrationGridModule.ResetCellValues(calEditorIndex)
         MenuLocalizer.UpdateCalibrationMenus()
         MenuLocalizer.UpdateMainMenuState()
         ' The close command stays available even with nothing loaded.
         ApplicationState.CalibrationEditors(calEditorIndex).Closemenu2.Visible = True
      End Sub

      ''' <summary>
      ''' Shows the table and descriptor sizes. Table 1024 with descriptor 1000 shows the truncation
      ''' marker with tooltip parameters {"1000","24"}, and both labels turn red. Table 1000 with
      ''' descriptor 1024 turns them red without the marker.
      ''' </summary>
      Public Sub UpdateSizeLabels(ByVal calEditorIndex As Integer)
         If ApplicationState.Calibrations(calEditorIndex).CalibrazioneCaricata Then
            ApplicationState.CalibrationEditors(calEditorIndex).dimcalibration.Text = Trim(Str(ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella))
            ApplicationState.CalibrationEditors(calEditorIndex).dimdescriptor.Text = Trim(Str(ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore))
            ApplicationState.CalibrationEditors(calEditorIndex).truncal.Visible = ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella > ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore
            Dim toolTipParams() As String = {Trim(Str(ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore)),
                                             Trim(Str(ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella - ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore))}
            ApplicationState.CalibrationEditors(calEditorIndex).EditorToolTip.SetToolTip(ApplicationState.CalibrationEditors(calEditorIndex).truncal, FormAndControlModule.Gestione_ToolTip(StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, "TRUNC", toolTipParams))
            If ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella <> ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_descrittore Then
               ApplicationState.CalibrationEditors(calEditorIndex).dimcalibration.BackColor = Color.Red
               ApplicationState.CalibrationEditors(calEditorIndex).dimdescriptor.BackColor = Color.Red
            Else
               ApplicationState.CalibrationEditors(calEditorIndex).dimcalibration.BackColor = Color.Transparent
               ApplicationState.CalibrationEditors(calEditorIndex).dimdescriptor.BackColor = Color.Transparent
            End If
         Else
            ApplicationState.CalibrationEditors(calEditorIndex).truncal.Visible = False
            ApplicationState.CalibrationEditors(calEditorIndex).dimcalibration.Text = ""
            ApplicationState.CalibrationEditors(calEditorIndex).dimdescriptor.Text = ""
            ApplicationState.CalibrationEditors(calEditorIndex).dimcalibration.BackColor = Color.Transparent
            ApplicationState.CalibrationEditors(calEditorIndex).dimdescriptor.BackColor = Color.Transparent
         End If
      End Sub

      ''' <summary>
      ''' Shows the descriptor name with the notes as its tooltip, and adds "/section" when a
      ''' section is set. Name "DESC_A" with section " S1 " reads "DESC_A/S1".
      ''' </summary>
      Public Sub UpdateDescriptorLabel(ByVal calEditorIndex As Integer)
         ApplicationState.CalibrationEditors(calEditorIndex).DESCRITTORE_LABEL.Text = ApplicationState.Calibrations(calEditorIndex).descriptorName
         ApplicationState.CalibrationEditors(calEditorIndex).EditorToolTip.SetToolTip(ApplicationState.CalibrationEditors(calEditorIndex).DESCRITTORE_LABEL, ApplicationState.Calibrations(calEditorIndex).descriptorNotes)
         If Trim(ApplicationState.Calibrations(calEditorIndex).descriptorSection) <> "" Then
            ApplicationState.CalibrationEditors(calEditorIndex).DESCRITTORE_LABEL.Text = ApplicationState.CalibrationEditors(calEditorIndex).DESCRITTORE_LABEL.Text & "/" & Trim(ApplicationState.Calibrations(calEditorIndex).descriptorSection)
         End If
      End Sub

      ''' <summary>
      ''' Each font is applied only if it is installed. Otherwise the controls keep their current
      ''' font. Both fonts use the size that GetCustomFontSize derives from CustomFontSize.
      ''' </summary>
      Public Sub ApplyCustomFonts(ByVal calEditorIndex As Integer)
         Dim fontName As String = "Courier New"
         If FontModule.Presente_font(fontName) Then
            Dim gridFont As New Font(fontName, FontModule.GetCustomFontSize(ApplicationState.CustomFontSize))
            ApplicationState.CalibrationEditors(calEditorIndex).Grid_Filter.Font = gridFont
            ApplicationState.CalibrationEditors(calEditorIndex).BPGrid_Column0.Font = gridFont
            ApplicationState.CalibrationEditors(calEditorIndex).BPGrid_Row0.Font = gridFont
         End If
         fontName = "Microsoft Sans Serif"
         If FontModule.Presente_font(fontName) Then
            Dim treeFont As New Font(fontName, FontModule.GetCustomFontSize(ApplicationState.CustomFontSize))
            ApplicationState.CalibrationEditors(calEditorIndex).ElencoGruppiEOggettiTreeDEV.Font = treeFont
         End If
      End Sub

      ''' <summary>
      ''' Opens a parameter-calibration window and its opener dialog only when all three NewMap
      ''' levels are 0 and no recent workspace exists. It returns True under those conditions even
      ''' when no window index was obtained.
      ''' </summary>
      Public Function OpenCalibrationEditor() As Boolean
         If ApplicationState.NewMapSetupLevel = 0 And ApplicationState.NewMapLearnLevel = 0 And ApplicationState.NewMapCustomLevel = 0 Then
            If Not WorkspaceState.HasRecentWorkspaces() Then
               Dim calEditorIndex As Integer = CalibrationWindowManager.OpenCalibrationWindow(400601, SoftwareCategory.PARAMETERCALIBRATION, False)
               If calEditorIndex > -1 Then
                  Using openerForm As New DalmeTra.Opener(calEditorIndex)
                     openerForm.ShowDialog(My.Forms.MainForm)
                  End Using
               End If
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End Function

      ''' <remarks>
      ''' Checks the descriptor selected by the calibration selector variables against the current one
      ''' </remarks>
      Public Sub CheckSelectorVariables(ByVal calEditorIndex As Integer)
         ' Copies the real table bytes into a separate array. When num_bytes_tabella_reali is 0
         ' the array is empty. Calibration_0based_Array must hold at least that many bytes, which
         ' LoadCalibrationTable ensures by growing it.
         Dim calibrationBytes(ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella_reali - 1) As Byte
         Dim selectorFound As Boolean
         Dim deviceIndex As Integer

         For byteIndex As Integer = 0 To ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella_reali - 1
            calibrationBytes(byteIndex) = ApplicationState.Calibrations(calEditorIndex).Calibration_0based_Array(byteIndex)
         Next
         selectorFound = False
         ' A device that cannot be found gives a negative index, and then the whole check is
         ' skipped with no message.
         deviceIndex = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName)

         Dim descriptorChanged As Boolean

         If Not (deviceIndex < 0) Then
            Dim isEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False
            ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.GetDevice_IsEncrypted(deviceIndex, isEncrypted, isPasswordProtected)
            Dim deviceKey As String = ApplicationState.Calibrations(calEditorIndex).Device_selezionato_DeviceKey
            Dim deviceDataSet As New DataSet
            Dim deviceFound As Boolean
            Dim signatureChecked As Boolean = False
            Dim signatureValid As Boolean = False
            Dim signatureValue As String = ""
            ' The device database is read into a fresh dataset, which does not affect the dataset
            ' used for the calibration load.
            If StartupModule.DeviceXmlStore.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, deviceDataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName), deviceFound, signatureChecked, signatureValid, signatureValue, Not StartupModule.DeviceAlterFlag, isEncrypted, isPasswordProtected, False, True) Then
               ' Not silent, so an incompatible database shows message 177 here as well.
               If CheckDatabaseVersion(deviceDataSet, False) Then
                  If deviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                     ' Only calibration types of the requested category are examined. The filter
                     ' is the category's numeric value, for example "Category=1".
                     For Each calibrationTypeRow As DataRow In deviceDataSet.Tables("CalibrationTypes").Select("Category=" & CStr(CInt(ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category)))
                        Dim descriptorId As String = CStr(calibrationTypeRow("ID"))
                        ' A type row missing one of the selector columns, or holding an
                        ' unconvertible value, is logged and skipped. The loop then moves on to
                        ' the next row.
                        Try
                           Dim selectorOffset As String = CStr(calibrationTypeRow("SelectorVariableOffset"))
                           Dim selectorSize As Integer = CInt(calibrationTypeRow("SelectorVariableSize"))
                           Dim selectorValue As Integer = CInt(calibrationTypeRow("SelectorVariableValue"))
                           ' The check goes further only if at least one type declares a selector
                           ' with a non-empty offset and a positive size.
                           If selectorOffset <> "" And selectorSize > 0 Then
                              selectorFound = True
                              Exit For
                           End If
                        Catch ex As Exception
                           CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                     Next
                  End If
                  If selectorFound Then
                     DeviceSettingsLoader.LoadDeviceSettings(calEditorIndex, deviceDataSet, isEncrypted, deviceKey, ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName)
                     ' GetCurrentDescriptorFILE works out the descriptor from the copied
                     ' calibration bytes using the selector definitions.
                     Dim currentDescriptor As String = StartupModule.DeviceScanner.GetCurrentDescriptorFILE(CalibrationSession.IsOnline, ApplicationState.Calibrations(calEditorIndex).ECTCommObj, deviceKey, deviceDataSet, CInt(ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category), calibrationBytes, descriptorChanged)
                     If currentDescriptor <> "" Then
                        ' The comparison ignores case. A mismatch only shows a toast with the
                        ' detected and current names, and the load is not stopped.
                        If ApplicationState.Calibrations(calEditorIndex).descriptorName.ToUpper <> currentDescriptor.ToUpper Then
                           Dim msgParams() As String = {currentDescriptor, ApplicationState.Calibrations(calEditorIndex).descriptorName}
                           DeviceUtilities.ShowToastOnControl(ApplicationState.CalibrationEditors(calEditorIndex), MenuTextHelper.GetMenuItemText("MsgBox", "MSG159", msgParams))
                        End If
                     End If
                  End If
                  deviceDataSet.Dispose()
               End If
            End If
         End If
      End Sub

      ''' <remarks>
      ''' Checks that the descriptor name matches the descriptors found on the ECU
      ''' </remarks>
      Public Sub ValidateDescriptorName(ByVal calEditorIndex As Integer, ByVal memoryIndex As Integer)
         Dim descriptorChanged As Boolean

         ' Runs only when a device is selected. Otherwise nothing is checked and no dataset is
         ' read.
         If ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName <> "" Then
            Dim isEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False
            ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.GetDevice_IsEncrypted(ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName, isEncrypted, isPasswordProtected)
            Dim deviceKey As String = ApplicationState.Calibrations(calEditorIndex).Device_selezionato_DeviceKey
            Dim deviceDataSet As New DataSet
            Dim deviceFound As Boolean
            Dim signatureChecked As Boolean = False
            Dim signatureValid As Boolean = False
            Dim signatureValue As String = ""
            If StartupModule.DeviceXmlStore.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, deviceDataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName), deviceFound, signatureChecked, signatureValid, signatureValue, Not StartupModule.DeviceAlterFlag, isEncrypted, isPasswordProtected, False, True) Then
               If CheckDatabaseVersion(deviceDataSet, False) Then
                  If deviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                     ' A declared selector only clears the wait state. The settings load and the
                     ' ECU query below run either way.
                     For Each calibrationTypeRow As DataRow In deviceDataSet.Tables("CalibrationTypes").Select("Category=" & CStr(CInt(ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category)))
                        Try
                           Dim selectorOffset As String = CStr(calibrationTypeRow("SelectorVariableOffset"))
                           Dim selectorSize As Integer = CInt(calibrationTypeRow("SelectorVariableSize"))
                           Dim selectorValue As Integer = CInt(calibrationTypeRow("SelectorVariableValue"))
                           If selectorOffset <> "" And selectorSize > 0 Then
                              CalibrationSession.SetWaitState(False)
                              Exit For
                           End If
                        Catch ex As Exception
                           CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                     Next
                  End If
                  DeviceSettingsLoader.LoadDeviceSettings(calEditorIndex, deviceDataSet, isEncrypted, deviceKey, ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName)
                  ' Returns the descriptor names that the ECU reports for the given memory index.
                  ' An empty list means no check is made.
                  Dim ecuDescriptors As List(Of String) = StartupModule.DeviceScanner.GetCurrentDescriptorECU(CalibrationSession.IsOnline, ApplicationState.Calibrations(calEditorIndex).ECTCommObj, ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj, deviceKey, deviceDataSet, ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category, memoryIndex, descriptorChanged)
                  If ecuDescriptors.Count > 0 Then
                     ' The current name is upper-cased but the list entries are not. A match
                     ' therefore needs the ECU names in upper case: "desc_a" matches an entry
                     ' "DESC_A" but not "Desc_A".
                     If Not ecuDescriptors.Contains(ApplicationState.Calibrations(calEditorIndex).descriptorName.ToUpper) Then
                        ' All reported names are joined with ", " into the toast text, followed by
                        ' the current name.
                        Dim descriptorList As String = Join(ecuDescriptors.ToArray, ", ")
                        Dim msgParams() As String = {descriptorList, ApplicationState.Calibrations(calEditorIndex).descriptorName}
                        DeviceUtilities.ShowToastOnControl(ApplicationState.CalibrationEditors(calEditorIndex), MenuTextHelper.GetMenuItemText("MsgBox", "MSG159", msgParams))
                     End If
                  End If
               End If
            End If
            deviceDataSet.Dispose()
         End If
      End Sub

      ''' <remarks>
      ''' Reads the device database of the calibration file and selects its descriptor
      ''' </remarks>
      Public Function LoadCalibrationDatabase(ByVal calEditorIndex As Integer, ByVal calFilePath As String, ByRef descriptorReadFlag As Boolean,
                                              ByRef calibrationFileName As String, ByRef calibrationDataset As DataSet,
                                              ByVal automaticMode As Boolean, Optional ByVal descriptorId As String = "") As Boolean
         ' True only when a descriptor is selected and read. Every early return leaves it False.
         Dim calibrationLoadedFlag As Boolean = False
         Dim deviceFound As Boolean
         Dim tableFileName As String = ""
         Dim descriptorName0Based As String = ""
         Dim descriptionNotes As String = ""
         Dim customCalibrationExtensionWithStartingDot As String = ""
         Dim selectedDevicePath As String = ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName
         Dim selectedDeviceDescription As String = ApplicationState.Calibrations(calEditorIndex).device_selezionato_descrizione_IDSymbol
         Dim selectedDeviceKey As String = ApplicationState.Calibrations(calEditorIndex).Device_selezionato_DeviceKey
         Dim tableLength As Integer

         ' The device database file must exist. Otherwise the method returns False with no
         ' message.
         If IO.File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(selectedDevicePath)) Then
            Dim signatureChecked As Boolean = False
            Dim signatureValid As Boolean = False
            Dim signatureValue As String = ""
            Dim isEncrypted As Boolean = False
            Dim isPasswordProtected As Boolean = False
            ' The database is read straight into the caller's dataset, which FinishCalibrationLoad
            ' uses afterwards.
            If ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, calibrationDataset, ECTDeviceFunctions.CleanMultiDeviceSuffix(selectedDevicePath), deviceFound, signatureChecked, signatureValid, signatureValue, Not StartupModule.DeviceAlterFlag, isEncrypted, isPasswordProtected, False, True) Then
               If CheckDatabaseVersion(calibrationDataset, False) Then
                  Dim embeddedDeviceName As String = ""
                  Dim embeddedDescriptor As String = ""
                  ' Only upper-case XML extensions are checked here: a name ending in ".tabx"
                  ' skips the embedded device check. For other files the If branch is empty and
                  ' the embedded names stay blank.
                  Dim fileExtension As String = IO.Path.GetExtension(calFilePath)
                  If fileExtension <> ".TABX" AndAlso fileExtension <> ".LRNX" AndAlso fileExtension <> ".ECFX" Then
                  Else
                     ' The embedded device name and descriptor come from the first CDFA row. An
                     ' exception is logged and leaves any value not yet read empty.
                     Try
                        Dim tableDataSet As New DataSet
                        Using tableReader As Xml.XmlReader = Xml.XmlReader.Create(calFilePath, New Xml.XmlReaderSettings With {.DtdProcessing = Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing})
                           tableDataSet.ReadXml(tableReader)
                        End Using
                        embeddedDeviceName = CStr(tableDataSet.Tables("CDFA").Rows(0)("DeviceName"))
                        embeddedDescriptor = CStr(tableDataSet.Tables("CDFA").Rows(0)("Descriptor"))
                        tableDataSet.Dispose()
                     Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                     End Try

                     ' The user is asked only when the embedded device differs from the selected
                     ' one by file name, ignoring case, is known to the device store, and its full
                     ' path also differs.
                     If embeddedDeviceName <> "" Then
                        If embeddedDeviceName.ToUpper <> IO.Path.GetFileName(selectedDevicePath).ToUpper Then
                           Dim embeddedDeviceIndex As Integer = StartupModule.DeviceXmlStore.GetDevice_MainIndex_FromDeviceIDInAnyForm(embeddedDeviceName)
                           If embeddedDeviceIndex > -1 Then
                              Dim embeddedDevicePath As String = StartupModule.DeviceXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(embeddedDeviceIndex).ToUpper
                              ' The multi-device ID carried in the embedded name is put back into
                              ' the resolved path, so the comparison and the stored path keep it.
                              embeddedDevicePath = StartupModule.DeviceXmlStore.InsertMultiDeviceId(embeddedDevicePath, StartupModule.DeviceXmlStore.ExtractMultiDeviceID(embeddedDeviceName))
                              Dim embeddedDeviceDescription As String = StartupModule.DeviceXmlStore.GetDevice_Description(embeddedDeviceIndex)
                              If ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName.ToUpper <> embeddedDevicePath Then
                                 ' Builds a two-row choice: row 0 is the embedded device and row 1
                                 ' is the current device. Their AbsoluteIndex values decide the
                                 ' branch after the dialog.
                                 Dim deviceChoiceForm As New FrmListaStringhePlain
                                 FormAndControlModule.Carico_lingua_form(StartupModule.SettingsDataSet, ApplicationState.LanguageCode, deviceChoiceForm, "frmListaStringhePlain", False)
                                 deviceChoiceForm.SearchVisible = False
                                 deviceChoiceForm.My_MultiSelectFlag = False
                                 deviceChoiceForm.My_RecordsCount = 0
                                 deviceChoiceForm.My_Record = Nothing
                                 deviceChoiceForm.My_List = New DataTable
                                 deviceChoiceForm.My_Rowfilter = ""
                                 deviceChoiceForm.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("AbsoluteIndex", 3, Nothing))
                                 deviceChoiceForm.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Device", 10, Nothing))
                                 deviceChoiceForm.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Description", 10, Nothing))
                                 deviceChoiceForm.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Type", 10, Nothing))
                                 deviceChoiceForm.My_List.Columns(0).Caption = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_DEVICENAME", Nothing)
                                 deviceChoiceForm.My_List.Columns(1).Caption = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_DEVICEDESCRIPTION", Nothing)
                                 deviceChoiceForm.My_List.Columns(2).Caption = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_DEVICETYPE", Nothing)
                                 deviceChoiceForm.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS", Nothing)
                                 Dim deviceRow As DataRow = deviceChoiceForm.My_List.NewRow
                                 deviceRow("AbsoluteIndex") = 0
                                 deviceRow("Device") = IO.Path.GetFileNameWithoutExtension(embeddedDeviceName)
                                 deviceRow("Description") = embeddedDeviceDescription
                                 deviceRow("Type") = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_EMBEDDEDDEVICE", Nothing)
                                 deviceChoiceForm.My_List.Rows.Add(deviceRow)
                                 deviceRow = deviceChoiceForm.My_List.NewRow
                                 deviceRow("AbsoluteIndex") = 1
                                 deviceRow("Device") = selectedDeviceKey
                                 deviceRow("Description") = selectedDeviceDescription
                                 deviceRow("Type") = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_CURRENTDEVICE", Nothing)
                                 deviceChoiceForm.My_List.Rows.Add(deviceRow)
                                 ' Each row of this array pairs a column name with the caption
                                 ' shown for it in the list.
                                 deviceChoiceForm.My_ColumnNamesToShowInTheVariableList = New String(2, 1) {}
                                 deviceChoiceForm.My_ColumnNamesToShowInTheVariableList(0, 0) = "Device"
                                 deviceChoiceForm.My_ColumnNamesToShowInTheVariableList(0, 1) = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_DEVICENAME", Nothing)
                                 deviceChoiceForm.My_ColumnNamesToShowInTheVariableList(1, 0) = "Description"
                                 deviceChoiceForm.My_ColumnNamesToShowInTheVariableList(1, 1) = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_DEVICEDESCRIPTION", Nothing)
                                 deviceChoiceForm.My_ColumnNamesToShowInTheVariableList(2, 0) = "Type"
                                 deviceChoiceForm.My_ColumnNamesToShowInTheVariableList(2, 1) = MenuTextHelper.GetMenuItemText("frmWinEditor", "DEVICEOPTIONS_DEVICETYPE", Nothing)
                                 deviceChoiceForm.CaricaValori()
                                 Dim tempFileDialogOpenFlag As Boolean = CalibrationHelpers.IsFileDialogOpen
                                 CalibrationHelpers.IsFileDialogOpen = True
                                 deviceChoiceForm.ShowDialog(My.Forms.MainForm)
                                 CalibrationHelpers.IsFileDialogOpen = tempFileDialogOpenFlag
                                 ' Closing the list without a choice abandons the whole load.
                                 If deviceChoiceForm.My_Record Is Nothing Then
                                    deviceChoiceForm.Dispose()
                                    Return False
                                 End If
                                 Dim selectedIndex As Integer = CInt(Val(deviceChoiceForm.My_Record(0)("AbsoluteIndex")))
                                 deviceChoiceForm.Dispose()
                                 ' Choosing the embedded device reads its database again into the
                                 ' same dataset, checks its version, saves it as the editor device
                                 ' and makes it the selected device. Choosing the current device
                                 ' keeps the dataset already read.
                                 If selectedIndex = 0 Then
                                    If ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, calibrationDataset, ECTDeviceFunctions.CleanMultiDeviceSuffix(embeddedDevicePath), deviceFound, signatureChecked, signatureValid, signatureValue, Not StartupModule.DeviceAlterFlag, isEncrypted, isPasswordProtected, False, True) Then
                                       If CheckDatabaseVersion(calibrationDataset, False) Then
                                          DeviceUtilities.SaveDeviceSettings("Editor", "Device", embeddedDevicePath)
                                          ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName = embeddedDevicePath
                                       Else
                                          Return False
                                       End If
                                    Else
                                       Return False
                                    End If
                                 End If
                              End If
                           End If
                        End If
                     End If

                     ' Str adds a leading space, giving for example "(Category =  1)". Apostrophes
                     ' in the descriptor are doubled for DataTable filter syntax, so "A'B" becomes
                     ' ID ='A''B'.
                     Dim calibrationTypeFilter As String = "(Category = " & Str(ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category) & ")"
                     calibrationTypeFilter = calibrationTypeFilter & " AND (ID ='" & embeddedDescriptor.Replace("'", "''") & "')"
                     Dim calibrationTypeRows() As DataRow = calibrationDataset.Tables("CalibrationTypes").Select(calibrationTypeFilter)
                     If calibrationTypeRows.Length = 0 Then
                        Dim msgParams() As String = {embeddedDescriptor}
                        ' An unknown embedded descriptor shows message 251. No aborts the load,
                        ' and Yes goes on with the caller's descriptorId.
                        If GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo, 251, msgParams) = MsgBoxResult.No Then Return False
                     Else
                        ' From here the descriptor selection is limited to the descriptor named
                        ' inside the file.
                        descriptorId = embeddedDescriptor
                     End If
                  End If

                  ' The encryption flags and signature of the database actually read are stored
                  ' with the calibration, together with its device path.
                  ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.CurrentDatabaseIsEncrypted = isEncrypted
                  ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.CurrentDatabaseIsPasswordProtected = isPasswordProtected
                  ApplicationState.Calibrations(calEditorIndex).device_della_calibrazione_signatureValue = signatureValue
                  ApplicationState.Calibrations(calEditorIndex).Device_della_calibrazione_fullPathDeviceName = ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName
                  Dim deviceName As String = ""
                  ' deviceName is then used as the key into DevIDVAR and as the device name for
                  ' the table-length query.
                  DeviceSettingsLoader.LoadDeviceSettings(calEditorIndex, calibrationDataset, isEncrypted, deviceName, ApplicationState.Calibrations(calEditorIndex).Device_selezionato_fullPathDeviceName)
                  Dim mapSwitchFieldContent As String = ApplicationState.Calibrations(calEditorIndex).ECTCommObj.GetMapSwitchFieldContent(calibrationDataset)
                  ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.Devicename = deviceName
                  ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.CalibrationOpenerFieldContent = mapSwitchFieldContent
                  ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ElfOriented = ApplicationState.Calibrations(calEditorIndex).ECTCommObj.DevIDVAR(deviceName).ElfOriented
                  Dim memoryMapTable As DataTable = calibrationDataset.Tables("MemoryMap")
                  Dim memoryMapRows() As DataRow = {}
                  Dim memoryMapIndexes() As Integer = {}
                  Dim calibrationCount As New CalibrationTypeCount
                  ' Fills memoryMapRows and the editable, downloadable and other counts for the
                  ' requested category and custom extension.
                  ApplicationState.Calibrations(calEditorIndex).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(calibrationDataset.Tables("MemoryMap"), ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category, ApplicationState.Calibrations(calEditorIndex).descriptorCustomCalibrationExtensionWithStartingDot, memoryMapRows, calibrationCount)
                  ' Without at least one editable calibration the method returns False and shows
                  ' no message.
                  If calibrationCount.EditableCalibrationCount > 0 Then
                     Dim tableLengthError As Boolean = False
                     ' The table length is read from the first memory-map row's start, stop and
                     ' size fields. Only the error flag is checked.
                     Dim tableLengthRead As Boolean = ApplicationState.Calibrations(calEditorIndex).ECTCommObj.GetLunghezzaTabella(CalibrationSession.IsOnline, memoryMapRows(0), deviceName, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", tableLength, tableLengthError)
                     Dim calibrationExtension As String
                     Dim calibrationName As String
                     If tableLengthError Then
                        Dim msgParams() As String = {}
                        GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 59, msgParams)
                        Return False
                     End If
                     ' This length is the memory size that ReadCalibrationDescriptor compares with
                     ' the descriptor size.
                     ApplicationState.Calibrations(calEditorIndex).memorySize = tableLength
                     ' Binary_Format is optional in the memory map and is treated as False when
                     ' the column is missing.
                     If memoryMapRows(0).Table.Columns.Contains("Binary_Format") Then
                        ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.Binary_Format = CBool(memoryMapRows(0)("Binary_Format"))
                     Else
                        ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.Binary_Format = False
                     End If
                     ' In automatic mode the path may not exist, because the table then comes from
                     ' the device.
                     If Not automaticMode Then
                        If Not IO.File.Exists(calFilePath) Then Return False
                     End If
                     ' The file path, loaded flag and TabelType 0 are set before the descriptor is
                     ' chosen, so they stay set even when the selection below fails.
                     ApplicationState.Calibrations(calEditorIndex).file_tabella = calFilePath
                     ApplicationState.Calibrations(calEditorIndex).CalibrazioneCaricata = True
                     ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.TabelType = 0
                     ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = 0
                     ' The editor mode is saved for every category except SYSTEMCALIBRATION.
                     If Not (ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category = SoftwareCategory.SYSTEMCALIBRATION) Then
                        Dim dontShowListBoxOrDevices As Boolean = False
                        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.SettingsFilePath, "Editor", "Mode",
                                                                    Trim(Str(ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.TabelType)), dontShowListBoxOrDevices, False)
                     End If
                     descriptorReadFlag = False
                     ' A descriptorId from the caller, or from the file, limits the choice to that
                     ' ID. The descriptor name and notes are stored only if the descriptor is then
                     ' read successfully.
                     If SelectCalibrationDescriptor(ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category, descriptorName0Based, descriptionNotes, customCalibrationExtensionWithStartingDot, calibrationDataset, calEditorIndex, descriptorId) = DialogResult.OK Then
                        Dim descriptorRead As Boolean = ApplicationState.Calibrations(calEditorIndex).Leggi_descrittore_dtb(CalibrationSession.IsOnline, StartupModule.DeviceAlterFlag, My.Forms.MainForm, ApplicationState.CalibrationEditors(calEditorIndex).tutti.Text, calibrationDataset, descriptorName0Based, calEditorIndex, False)
                        If descriptorRead Then
                           ApplicationState.Calibrations(calEditorIndex).descriptorName = descriptorName0Based
                           ApplicationState.Calibrations(calEditorIndex).descriptorNotes = descriptionNotes
                           ApplicationState.Calibrations(calEditorIndex).descriptorCustomCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(customCalibrationExtensionWithStartingDot)
                           descriptorReadFlag = True
                           calibrationLoadedFlag = True
                        Else
                           descriptorReadFlag = False
                           calibrationLoadedFlag = False
                        End If
                     Else
                        calibrationLoadedFlag = False
                     End If
                     ' Automatic mode names the table DirectoryPrefix plus the default extension
                     ' and clears the stored folder. Manual mode rebuilds the name from the chosen
                     ' path and remembers its folder for the next dialog.
                     calibrationExtension = GetDefaultCalibrationExtension(calEditorIndex)
                     If automaticMode Then
                        calibrationName = DirectoryPrefix & calibrationExtension
                        ApplicationState.Calibrations(calEditorIndex).DIRTROVATA_EDITOR = ""
                     Else
                        Dim tableFolder As String = ""
                        FileModule.Split_FileName_Into_Parts(ApplicationState.Calibrations(calEditorIndex).file_tabella, tableFolder, tableFileName, calibrationExtension)
                        calibrationName = tableFileName & "." & calibrationExtension
                        ApplicationState.Calibrations(calEditorIndex).DIRTROVATA_EDITOR = tableFolder
                     End If
                     ' The name is returned even when the descriptor failed. FinishCalibrationLoad
                     ' joins it with DIRTROVATA_EDITOR.
                     calibrationFileName = calibrationName
                     ApplicationState.CalibrationEditors(calEditorIndex).Refresh()
                  End If
               End If
            End If
         End If
         Return calibrationLoadedFlag
      End Function

      ''' <summary>
      ''' Uses the same category-to-extension mapping as GetCalibrationFileFilter. The parameter
      ''' category and any unknown category give ".TAB".
      ''' </summary>
      Private Function GetDefaultCalibrationExtension(ByVal calEditorIndex As Integer) As String
         Dim defaultCalibrationExtensionWithStartingDot As String
         Select Case ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category
            Case SoftwareCategory.SETUPCALIBRATION
               defaultCalibrationExtensionWithStartingDot = ".ECF"
            Case SoftwareCategory.LEARNCALIBRATION
               defaultCalibrationExtensionWithStartingDot = ".LRN"
            Case SoftwareCategory.CUSTOMCALIBRATION
               defaultCalibrationExtensionWithStartingDot = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(ApplicationState.Calibrations(calEditorIndex).descriptorCustomCalibrationExtensionWithStartingDot)
            Case Else
               defaultCalibrationExtensionWithStartingDot = ".TAB"
         End Select
         Return defaultCalibrationExtensionWithStartingDot
      End Function

      ''' <remarks>
      ''' Loads the calibration table and the descriptor after the device database has been read
      ''' </remarks>
      Public Function FinishCalibrationLoad(ByVal calEditorIndex As Integer, ByVal descriptorReadFlag As Boolean, ByVal calibrationFileName As String,
                                            ByRef calibrationDataset As DataSet, ByVal readedFromDevice As Boolean) As Boolean
         ' Never assigned, so a successful load clears any stored section text.
         Dim descriptorSection As String = ""
         Dim descriptorLoadedFlag As Boolean = False
         Dim ricevuto_srecord As Boolean
         Dim checksumStartIndex As Integer
         Dim checksumValue As Integer

         ' Without a read descriptor nothing is loaded. The menus are refreshed and False is
         ' returned.
         If descriptorReadFlag Then
            ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.TabelType = 0
            ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.ProgressiveMemoryMapCalibration1BasedIndex = 0
            MenuLocalizer.UpdateMainMenuState()
            MenuLocalizer.UpdateCalibrationMenus()
            ' file_tabella is rebuilt from the remembered folder and the name that
            ' LoadCalibrationDatabase returned, replacing the path that method stored.
            ApplicationState.Calibrations(calEditorIndex).file_tabella = ApplicationState.Calibrations(calEditorIndex).DIRTROVATA_EDITOR & "\" & calibrationFileName
            ApplicationState.Calibrations(calEditorIndex).CalibrazioneCaricata = True
            CalibrationGridModule.SetCalibrationWindowNameSetup(calEditorIndex)
            If ECTCalibrationMethods.CalibrazioniValide(calibrationDataset) Then
               ' readedFromDevice decides whether the table comes from file_tabella or is only
               ' sized for a device read.
               If LoadCalibrationTable(calEditorIndex, readedFromDevice, calibrationDataset) Then
                  ' Runs after the table bytes are in place, because it works out the descriptor
                  ' from those bytes.
                  CheckSelectorVariables(calEditorIndex)

                  Dim currentCursor As Cursor = Cursor.Current
                  Cursor.Current = Cursors.WaitCursor

                  Dim descriptorNameNoSpace As String = ApplicationState.Calibrations(calEditorIndex).descriptorName
                  Dim currentSelectionType() As DataRow = calibrationDataset.Tables("CalibrationTypes").Select("ID = '" & StringModule.DesNormalizzaNomeC(descriptorNameNoSpace) & "'")

                  If currentSelectionType.Length > 0 Then
                     Dim typeAddress As String = CType(currentSelectionType(0).Item("Address"), String)
                     ' The descriptor is read again with the last argument True. A False result
                     ' leaves the loaded table in place and only makes the method return False.
                     ricevuto_srecord = ApplicationState.Calibrations(calEditorIndex).Leggi_descrittore_dtb(CalibrationSession.IsOnline, StartupModule.DeviceAlterFlag, My.Forms.MainForm, ApplicationState.CalibrationEditors(calEditorIndex).tutti.Text, calibrationDataset, StringModule.DesNormalizzaNomeC(descriptorNameNoSpace), calEditorIndex, True)
                  End If

                  Cursor.Current = currentCursor

                  If ricevuto_srecord Then
                     ApplicationState.Calibrations(calEditorIndex).descriptorSection = descriptorSection
                     ApplicationState.Calibrations(calEditorIndex).confronto_svalidato = False
                     ApplicationState.SetTableModified(calEditorIndex, False)
                     CalibrationGridModule.RefreshNameAndDateView(calEditorIndex)
                     Dim checksumObject As New OggettoDescrittoreClassFromDatabase
                     ' For a device table the checksum is read with the last argument False and
                     ' then written back. For a file table it is only read. In both cases it is
                     ' shown.
                     CalibrationGridModule.ReadChecksum(calEditorIndex, checksumObject, checksumStartIndex, checksumValue, Not readedFromDevice)
                     If readedFromDevice Then CalibrationGridModule.WriteChecksum(calEditorIndex, checksumObject, checksumStartIndex, checksumValue)
                     CalibrationGridModule.ShowChecksumLabel(calEditorIndex, checksumObject, checksumValue)

                     'Se il device è gia caricato lo riattivo subito
                     If Not ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato And ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.num_bytes_tabella_reali > 0 Then
                        ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = True
                        ' Built once, only when not already built and the table has real bytes.
                        CalibrationTreeBuilder.RebuildGroupTree(calEditorIndex)
                     End If
                     ' Enabled without regard to ReadOnlyFlag, unlike ReadCalibrationDescriptor.
                     ' OpenCalibrationFile clears that flag afterwards.
                     ApplicationState.CalibrationEditors(calEditorIndex).ModificaNomeEData.Enabled = True
                     ApplicationState.CalibrationEditors(calEditorIndex).note_su_tabella_GO.Enabled = True
                     CalibrationGridModule.SetArrayCalibrationView(calEditorIndex, False)
                     CalibrationGridModule.RefreshExportTargets()
                     descriptorLoadedFlag = True
                  End If
               Else
                  ' Reached when the table could not be loaded, so the partial state is cleared.
                  ResetCalibrationView(calEditorIndex)
               End If
            Else
               ' An invalid calibration dataset also resets the view before any table is read.
               ResetCalibrationView(calEditorIndex)
            End If
         End If

         ComparisonModule.RefreshCalibrationMenus(False)

         If Not descriptorLoadedFlag Then
            ApplicationState.Calibrations(calEditorIndex).AlberoDescrittoreCaricato = False
         Else
            MenuTextHelper.ApplyMenuText(ApplicationState.CalibrationEditors(calEditorIndex), ApplicationState.CalibrationEditors(calEditorIndex).GRANDEZZE)
         End If

         Return descriptorLoadedFlag
      End Function

      ''' <remarks>
      ''' Selects the descriptor of the requested category in the device database
      ''' </remarks>
      Public Function SelectCalibrationDescriptor(ByVal calibrationCategory As SoftwareCategory, ByRef descriptorName0Based As String, ByRef descriptionNotes As String,
                                                  ByRef customCalibrationExtensionWithStartingDot As String, ByRef calibrationDataset As DataSet,
                                                  ByVal calEditorIndex As Integer, ByVal descriptorId As String) As DialogResult
         ' All outputs are cleared first, so callers get empty strings whenever the result is not
         ' OK.
         Dim selectionResult As DialogResult = DialogResult.None
         descriptorName0Based = ""
         descriptionNotes = ""
         customCalibrationExtensionWithStartingDot = ""
         ' Any exception is logged and the result stays None, with no message shown.
         Try
            If ECTCalibrationMethods.CalibrazioniValide(calibrationDataset) Then
               Dim calibrationTypeFilter As String = "(Category = " & Str(calibrationCategory) & ")"
               If descriptorId <> "" Then calibrationTypeFilter = calibrationTypeFilter & " AND (ID ='" & descriptorId.Replace("'", "''") & "')"
               Dim calibrationTypeRows() As DataRow = calibrationDataset.Tables("CalibrationTypes").Select(calibrationTypeFilter)
               ' Narrowing is done only for TabelType 1 when several types match. ELF-oriented
               ' devices compare each type's Address with the start address of the selected table,
               ' and other devices compare the type ID with the current descriptor name.
               If calibrationTypeRows.Length > 1 And ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.TabelType = 1 Then
                  Dim tableStartAddress As ULong = ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
                  Dim matchCount As Integer = 0
                  For rowIndex As Integer = 0 To calibrationTypeRows.Length - 1
                     If ApplicationState.Calibrations(calEditorIndex).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(calEditorIndex).Device_selezionato_DeviceKey).ElfOriented Then
                        Dim typeAddress As String = CStr(calibrationTypeRows(rowIndex)("Address"))
                        If CLng(StringModule.ValTollerante_BinEsaDecSeparatori(typeAddress, False)) = tableStartAddress Then matchCount += 1
                     Else
                        If ApplicationState.Calibrations(calEditorIndex).descriptorName = CStr(calibrationTypeRows(rowIndex)("ID")) Then matchCount += 1
                     End If
                  Next
                  ' Narrowed only on exactly one match. Addresses 4096, 8192 and 12288 with start
                  ' 8192 give one match, so that row moves to index 0 and the array shrinks to it.
                  If matchCount = 1 Then
                     For rowIndex As Integer = 0 To calibrationTypeRows.Length - 1
                        If ApplicationState.Calibrations(calEditorIndex).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(calEditorIndex).Device_selezionato_DeviceKey).ElfOriented Then
                           Dim typeAddress As String = CStr(calibrationTypeRows(rowIndex)("Address"))
                           If CLng(StringModule.ValTollerante_BinEsaDecSeparatori(typeAddress, False)) = tableStartAddress Then
                              calibrationTypeRows(0) = calibrationTypeRows(rowIndex)
                              ReDim Preserve calibrationTypeRows(0)
                              Exit For
                           End If
                        Else
                           If ApplicationState.Calibrations(calEditorIndex).descriptorName = CStr(calibrationTypeRows(rowIndex)("ID")) Then
                              calibrationTypeRows(0) = calibrationTypeRows(rowIndex)
                              ReDim Preserve calibrationTypeRows(0)
                              Exit For
                           End If
                        End If
                     Next
                  End If
               End If
               ' Several remaining types give a result of None with no message. Zero types show
               ' message 43.
               If calibrationTypeRows.Length > 1 Then
               ElseIf calibrationTypeRows.Length = 1 Then
                  descriptorName0Based = CStr(calibrationTypeRows(0)("ID"))
                  If calibrationTypeRows(0).Table.Columns.Contains("Notes") Then
                     descriptionNotes = CStr(calibrationTypeRows(0)("Notes"))
                  Else
                     descriptionNotes = ""
                  End If
                  If calibrationTypeRows(0).Table.Columns.Contains("CustomDescriptorCalibrationExtension") Then
                     customCalibrationExtensionWithStartingDot = CStr(calibrationTypeRows(0)("CustomDescriptorCalibrationExtension"))
                  Else
                     customCalibrationExtensionWithStartingDot = ""
                  End If
                  ' With no custom extension in the type row, ZenbeDor supplies a default for that
                  ' descriptor and category.
                  If customCalibrationExtensionWithStartingDot = "" Then ZenbeDor.GetDefaultCalibrationExtensionBasedOnDescriptorName(calibrationDataset, calibrationCategory, descriptorName0Based, customCalibrationExtensionWithStartingDot)
                  selectionResult = DialogResult.OK
               Else
                  Dim msgParams() As String = {}
                  GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 43, msgParams)
               End If
            Else
               Dim msgParams() As String = {}
               ' The same message 43 is shown when the dataset holds no valid calibrations.
               GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 43, msgParams)
            End If
         Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
         End Try
         Return selectionResult
      End Function

      ''' <summary>
      ''' The separator appears whenever the vector flag is set. The back button also needs Panel1
      ''' of the main splitter collapsed.
      ''' </summary>
      Public Sub UpdateGetBackButton(ByVal calEditorIndex As Integer)
         If CalibrationGridModule.IsVectorFlagSet(calEditorIndex) Then
            ApplicationState.CalibrationEditors(calEditorIndex).Vback.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "GETBACK", Nothing)
            ApplicationState.CalibrationEditors(calEditorIndex).vback_Separator.Visible = True
            ApplicationState.CalibrationEditors(calEditorIndex).Vback.Visible = ApplicationState.CalibrationEditors(calEditorIndex).MainSplitContainer1.Panel1Collapsed
         Else
            ApplicationState.CalibrationEditors(calEditorIndex).vback_Separator.Visible = False
            ApplicationState.CalibrationEditors(calEditorIndex).Vback.Visible = False
         End If
      End Sub

      ''' <remarks>
      ''' Selects the memory calibration index and loads the corresponding calibration
      ''' </remarks>
      Public Function SetCalibrationMemoryIndex(ByVal calEditorIndex As Integer, ByVal memoryIndex As Integer, ByVal loadMode As Integer,
                                                ByRef calibrationName As String, Optional ByVal forceReload As Boolean = False) As Boolean
         ' True when the request was accepted, even if the index and name were unchanged and
         ' nothing was reloaded.
         Dim indexChanged As Boolean = False
         ' The toolbar is disabled and IsLoaded is set for the whole switch. Both are restored at
         ' the end of the method.
         My.Forms.MainForm.MainToolStripDev.Enabled = False
         Dim result As MsgBoxResult
         Dim currentCursor As Cursor = Cursor.Current
         Cursor.Current = Cursors.WaitCursor
         CalibrationGridModule.IsLoaded = True
         Dim previousName As String = ""
         ' A memory index of 0 does nothing and returns False.
         If memoryIndex <> 0 Then
            ' The current name comes from the table file name for TabelType 0, and otherwise from
            ' the name stored in the calibration.
            If ApplicationState.Calibrations(calEditorIndex).BasicCalibrationInfo.TabelType = 0 Then
               Dim tableFilePath As String = ApplicationState.Calibrations(calEditorIndex).file_tabella
               Dim tableFolder As String = ""
               Dim tableExtension As String = ""
               FileModule.Split_FileName_Into_Parts(tableFilePath, tableFolder, previousName, tableExtension)
            Else
               previousName = ApplicationState.Calibrations(calEditorIndex).NomeInCalibrazione
            End If
            Dim oldName As String = previousName
            Dim newName As String = ApplicationState.Calibrations(calEditorIndex).NomeInCalibrazione
            Dim newDate As String = ApplicationState.Calibrations(calEditorIndex).DataInCalibrazione
            Dim newTime As String = ApplicationState.Calibrations(calEditorIndex).OraInCalibrazione
            Dim illegalName As Boolean = ApplicationState.Calibrations(calEditorIndex).IllegalNameAndDateField
            Dim continueFlag As Boolean = True
            ' Only a positive index parses the requested name. A negative index keeps the current
            ' name, date and time.
            If memoryIndex > -1 Then
               Dim requestedName As String = calibrationName
               Dim illegalRequestedName As Boolean = False
               ' If cleaning would change the name, message 229 asks whether to keep it. Yes keeps
               ' it marked as illegal, and No abandons the switch.
               If StringModule.PULISCI_STRINGA(requestedName, False, False) <> requestedName Then
                  Dim msgParams() As String = {}
                  result = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo, 229, msgParams)
                  If result = MsgBoxResult.Yes Then
                     illegalRequestedName = True
                  Else
                     continueFlag = False
                  End If
               End If
               If continueFlag Then
                  Dim namePart As String = ""
                  Dim datePart As String = ""
                  Dim timePart As String = ""
                  ' Splits the requested name into name, date and time parts, which replace the
                  ' stored ones only when a reload happens.
                  TalvaLor.CalibrationModule.IsolaPartiNomeTabella(requestedName, namePart, datePart, timePart)
                  illegalName = illegalRequestedName
                  newName = namePart
                  newDate = datePart
                  newTime = timePart
               End If
            End If
            If continueFlag Then
               ' A reload happens when the index or name changes, or when forceReload is set.
               If ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex <> memoryIndex Or oldName <> newName Or forceReload Then
                  CalibrationFlags.ResetLicenseCache(False)
                  ' A missing license shows a failure and resets memoryIndex to the current index
                  ' through ByRef. The switch is abandoned.
                  If Not CheckCategoryLicense(calEditorIndex, memoryIndex) Then
                     continueFlag = False
                  Else
                     Dim tableUpdated As Boolean = False
                     ' Runs before the name fields and index are replaced.
                     CalibrationCommands.UpdateTableValues(calEditorIndex, tableUpdated, True)
                     ApplicationState.Calibrations(calEditorIndex).IllegalNameAndDateField = illegalName
                     ApplicationState.Calibrations(calEditorIndex).NomeInCalibrazione = newName
                     ApplicationState.Calibrations(calEditorIndex).DataInCalibrazione = newDate
                     ApplicationState.Calibrations(calEditorIndex).OraInCalibrazione = newTime
                     ' The loader is chosen from default_Calibration_Category, while the license
                     ' check used Requested_Calibration_Category.
                     If ApplicationState.Calibrations(calEditorIndex).default_Calibration_Category = SoftwareCategory.PARAMETERCALIBRATION Then
                        ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                        Select Case ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex
                           Case 1
                              ' For memory 1, loadMode 2 loads with argument 0 and any other mode
                              ' loads with argument 1.
                              If loadMode = 2 Then
                                 CalibrationGridModule.LoadCalibration(calEditorIndex, 0)
                                 If ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Text = "" Then
                                    If loadMode > 0 Then memoryIndex = 0
                                 End If
                              Else
                                 CalibrationGridModule.LoadCalibration(calEditorIndex, 1)
                                 If ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Text = "" Then
                                    If loadMode > 0 Then memoryIndex = 0
                                 End If
                              End If
                           ' memoryIndex is ByVal. Setting it to 0 after an empty name label
                           ' matters only where it is then stored as the progressive index.
                           Case Is > 1
                              CalibrationGridModule.LoadCalibration(calEditorIndex, ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex)
                              If ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Text = "" Then
                                 If loadMode > 0 Then
                                    memoryIndex = 0
                                    ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                                 End If
                              End If
                        End Select
                     ElseIf ApplicationState.Calibrations(calEditorIndex).default_Calibration_Category = SoftwareCategory.LEARNCALIBRATION Then
                        ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                        CalibrationGridModule.LoadCalibration2(calEditorIndex, ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex)
                        If ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Text = "" Then
                           If loadMode > 0 Then
                              memoryIndex = 0
                              ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                           End If
                        End If
                     ElseIf ApplicationState.Calibrations(calEditorIndex).default_Calibration_Category = SoftwareCategory.SETUPCALIBRATION Then
                        ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                        CalibrationGridModule.LoadCalibrationTable2(calEditorIndex)
                        If ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Text = "" Then
                           If loadMode > 0 Then
                              memoryIndex = 0
                              ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                           End If
                        End If
                     ElseIf ApplicationState.Calibrations(calEditorIndex).default_Calibration_Category = SoftwareCategory.CUSTOMCALIBRATION Then
                        ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                        CalibrationGridModule.LoadCalibrationTable(calEditorIndex, ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex)
                        If ApplicationState.CalibrationEditors(calEditorIndex).NOME_LABEL.Text = "" Then
                           If loadMode > 0 Then
                              memoryIndex = 0
                              ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex = CShort(memoryIndex)
                           End If
                        End If
                     End If
                     ' The workspace is exported after every reload, whichever category branch
                     ' ran.
                     WorkspaceState.ExportWorkspace()
                  End If
               End If
               ' A refused license or a declined illegal name leaves indexChanged False.
               If continueFlag Then indexChanged = True
            End If
         End If
         CalibrationGridModule.IsLoaded = False
         Cursor.Current = currentCursor
         My.Forms.MainForm.MainToolStripDev.Enabled = True
         Return indexChanged
      End Function

      ''' <summary>
      ''' Indexes of 0 or below always pass. A positive index needs the license of the requested
      ''' category, and other categories such as SYSTEMCALIBRATION pass unchecked. On refusal
      ''' memoryIndex is reset to the current index.
      ''' </summary>
      Private Function CheckCategoryLicense(ByVal calEditorIndex As Integer, ByRef memoryIndex As Integer) As Boolean
         If memoryIndex > 0 Then
            Select Case ApplicationState.Calibrations(calEditorIndex).Requested_Calibration_Category
               Case SoftwareCategory.PARAMETERCALIBRATION
                  If Not CalibrationFlags.MainCalibrationEnabled Then
                     Dim msgParams() As String = {}
                     ApplicationState.ShowLicenseFailure(ApplicationState.Calibrations(calEditorIndex).ECTCommObj, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, msgParams)
                     memoryIndex = ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex
                     Return False
                  End If
               Case SoftwareCategory.SETUPCALIBRATION
                  If Not CalibrationFlags.SetupCalibrationEnabled Then
                     Dim msgParams() As String = {}
                     ApplicationState.ShowLicenseFailure(ApplicationState.Calibrations(calEditorIndex).ECTCommObj, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, msgParams)
                     memoryIndex = ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex
                     Return False
                  End If
               Case SoftwareCategory.LEARNCALIBRATION
                  If Not CalibrationFlags.LearnCalibrationEnabled Then
                     Dim msgParams() As String = {}
                     ApplicationState.ShowLicenseFailure(ApplicationState.Calibrations(calEditorIndex).ECTCommObj, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, msgParams)
                     memoryIndex = ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex
                     Return False
                  End If
               Case SoftwareCategory.CUSTOMCALIBRATION
                  If Not CalibrationFlags.CustomCalibrationEnabled Then
                     Dim msgParams() As String = {}
                     ApplicationState.ShowLicenseFailure(ApplicationState.Calibrations(calEditorIndex).ECTCommObj, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, msgParams)
                     memoryIndex = ApplicationState.Calibrations(calEditorIndex).ProgressiveMemoryMapCalibration1BasedIndex
                     Return False
                  End If
            End Select
         End If
         Return True
      End Function

      ''' <remarks>
      ''' Checks that the device database is compatible with the program version
      ''' </remarks>
      Public Function CheckDatabaseVersion(ByVal databaseDataSet As DataSet, ByVal silentMode As Boolean) As Boolean
         ' Accepted only with a Version table whose version VersioneMinore_COMPLETA does not flag
         ' against the application version, plus a Groups table.
         Dim databaseVersion As VersionModule.ECTVersion
         ' All three rejection cases show the same message 177 unless silentMode is set.
         If Not databaseDataSet.Tables.Contains("Version") Then
            If Not silentMode Then
               Dim msgParams() As String = {}
               GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 177, msgParams)
            End If
            Return False
         Else
            ' Reads the first Version row. A missing row or non-numeric field throws to the
            ' caller.
            databaseVersion = New VersionModule.ECTVersion With {
               .Major = CInt(databaseDataSet.Tables("Version").Rows(0)("Major")),
               .Minor = CInt(databaseDataSet.Tables("Version").Rows(0)("Minor")),
               .Revision = CInt(databaseDataSet.Tables("Version").Rows(0)("Revision")),
               .Build = CInt(databaseDataSet.Tables("Version").Rows(0)("Build"))}
            ' True from VersioneMinore_COMPLETA for the database and application versions rejects
            ' the database.
            If VersionModule.VersioneMinore_COMPLETA(databaseVersion, CalibrationSession.AppVersion) Then
               If Not silentMode Then
                  Dim msgParams() As String = {}
                  GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 177, msgParams)
               End If
               Return False
            Else
               ' The Groups table is needed even when the version is accepted.
               If Not databaseDataSet.Tables.Contains("Groups") Then
                  If Not silentMode Then
                     Dim msgParams() As String = {}
                     GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 177, msgParams)
                  End If
                  Return False
               Else
                  Return True
               End If
            End If
         End If
      End Function

   End Module

End Namespace
