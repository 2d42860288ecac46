' Checks eleven tables of _device.DeviceDataSet one after another, in the fixed order
' CalibrationFormulas, CalibrationSharedAxes, CalibrationTypes, Groups, CalibrationScalings,
' Increments, CalibrationLimits, CalibrationValues, CalibrationCurves, CalibrationMaps and
' CalibrationCuboids, and reshapes each one that differs from the layout written out here. Every
' section follows the same path: an optional drop when key columns are missing, a create block
' when the table is absent, and otherwise back-fills, Int16-to-Int32 widenings and default resets
' on the stored table. Within a section the drop test runs before the create test, which is what
' turns a drop into an empty rebuild in the same call. Every column object comes from
' AggiungiCampo, and some kept tables are also handed to ConvertSignedColumnToBoolean and
' AddChannelFlagColumns. Between sections the only carried state is the reused TmpDataTable, the
' function result and the flags and log string on _device.
Option Explicit On
Imports LandaVik
Imports LandaVik.LorneNex
Imports LandaVik.AlreTec
Imports DevComponents.DotNetBar.SuperGrid
Imports GallaNor.CommonModuleAC

Namespace ECTDbClassLibrary
Partial Public Class ReadVersionAndCheckDevice

    ''' <summary>
    ''' Brings every calibration table in _device.DeviceDataSet to the current layout and returns
    ''' True when anything was changed. The result variable is the Boolean function name, which
    ''' starts as False, so a data set already in the current layout returns False. Each change also
    ''' sets LogicallyDeclaredChangeFlag and ModificaInizialeStruttura and appends one line to
    ''' ModificaInizialeStruttura_string. Nothing here clears those flags, so a True set before this
    ''' call is kept.
    ''' </summary>
    Private Function EnsureCalibrationSchema() As Boolean
        ' TmpDataTable is reused by every section below. Each section looks its table up again by
        ' name instead of keeping an earlier reference, because a Tables.Remove in between would
        ' leave the old reference pointing at a table no longer in DeviceDataSet.
        Dim TmpDataTable As DataTable

        '"CalibrationFormulas"
        If Not _device.DeviceDataSet.Tables.Contains("CalibrationFormulas") Then
            ' Tables.Add with a name builds an empty DataTable inside DeviceDataSet and returns
            ' it, so every column added below lands directly on the table the data set holds. The
            ' Contains test above is what keeps this call from meeting a table of the same name
            ' already in the collection. A new table has no rows, so nothing needs to be written
            ' into existing rows for any of these columns.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationFormulas")
            ' Columns are appended in the order of this list, so a freshly built table has its
            ' columns in exactly this sequence. A stored table that gains a column later through a
            ' back-fill gets it at the end instead, so column positions differ between new and
            ' stored tables and any code reading these tables has to address columns by name, not
            ' by index.
            TmpDataTable.Columns.Add(AggiungiCampo("ID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Formula", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("InverseFormula", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
            ' Assigning to the function name only sets the value that will be returned; unlike
            ' Return it does not leave the function, so every later section still runs in this
            ' call and can add its own changes to the log.
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            ' Every log entry starts with vbCrLf, so the accumulated string begins with a line
            ' break. For example, a first pass on an empty data set starts the log with vbCrLf &
            ' "add table CalibrationFormulas", followed by one line per table created after it.
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationFormulas"
        Else
            ' CalibrationFormulas is never dropped. Each of its five columns is added back one at
            ' a time if absent, so a partial stored table keeps its rows.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationFormulas")
            ' Each of the five column checks is independent of the others. A stored table missing,
            ' say, Formula and Notes gets two additions and two log lines, "CalibrationFormulas
            ' add field Formula" and "CalibrationFormulas add field Notes", in that order, while
            ' the three columns it already had are left as they are.
            If Not TmpDataTable.Columns.Contains("ID") Then
                ' The back-fill uses the same AggiungiCampo arguments as the creation list above.
                ' A change to a name, code or default has to be made in both places, or stored and
                ' freshly built tables end up with different columns.
                TmpDataTable.Columns.Add(AggiungiCampo("ID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field ID"
            End If
            If Not TmpDataTable.Columns.Contains("CalibrationTypeID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field CalibrationTypeID"
            End If
            If Not TmpDataTable.Columns.Contains("Formula") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Formula", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Formula"
            End If
            If Not TmpDataTable.Columns.Contains("InverseFormula") Then
                TmpDataTable.Columns.Add(AggiungiCampo("InverseFormula", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field InverseFormula"
            End If
            ' Notes is the only CalibrationFormulas column given a third argument, the empty
            ' string, both at creation and here. Unlike the Notes back-fills for
            ' CalibrationLimits, CalibrationValues, CalibrationCurves, CalibrationMaps and
            ' CalibrationCuboids, no loop writes into the rows already stored in this table.
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Notes"
            End If
        End If

        '"CalibrationSharedAxes"
        If Not _device.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
            ' The shared-axis layout has a single breakpoint block, BreakPoint1, and no Var_ value
            ' columns; those appear only in CalibrationValues, CalibrationCurves, CalibrationMaps
            ' and CalibrationCuboids. Stored rows never reach this branch, so no row values are
            ' written while the table is built.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationSharedAxes")
            TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetByte", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetBit", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("GroupID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno ad 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByte", 4))  'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByteSingleValue", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("Signed", 1))  'si,no
            ' ELFVarType is given 0 as third argument here, and every back-fill for it in
            ' SharedAxes, Values, Curves, Maps and Cuboids passes the same 0, so new and stored
            ' tables get the same argument for this column.
            TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))  'Enumerativo fisso numerico

            ' The stored-table branch of this section never looks at Exportable. The default reset
            ' to True applied to CalibrationValues, CalibrationCurves, CalibrationMaps and
            ' CalibrationCuboids therefore does not happen for CalibrationSharedAxes, and a stored
            ' table missing Exportable is not given one.
            TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL1", 10))

            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ReferenceChannel", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Count", 4))   'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))   'numerico intero senza segno a 1 byte

            ' No section anywhere in this method back-fills IsArray or UseMaxSize. A stored table
            ' of any kind that lacks these two columns keeps lacking them unless it is dropped and
            ' rebuilt by one of the drop tests.
            TmpDataTable.Columns.Add(AggiungiCampo("IsArray", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("UseMaxSize", 1, True))    'si,no
            ' Validated is created without a third argument. For a stored CalibrationSharedAxes
            ' there is no Validated check at all, whereas the stored-table branches of
            ' CalibrationTypes, CalibrationLimits, CalibrationValues, CalibrationCurves,
            ' CalibrationMaps and CalibrationCuboids add it and write False into every row.
            TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))

            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationSharedAxes"
        Else
            ' CalibrationSharedAxes is never dropped. Only the two widenings and the columns
            ' checked below are brought up to date. A stored table missing any other column of the
            ' layout above stays without it.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationSharedAxes")
            ' The Contains test must come first: the column indexer returns Nothing for an unknown
            ' name, and reading DataType from Nothing would raise a NullReferenceException. A
            ' stored table without NByte skips the widening and is not given the column either,
            ' since nothing later in this branch adds NByte.
            If (TmpDataTable.Columns.Contains("NByte")) Then
                ' Widening runs only when the column is exactly Int16. A column already Int32 is
                ' left alone, so running this again logs nothing. Int16 stops at 32767 while Int32
                ' reaches 2147483647, so a byte count such as 40000 can only be held after this
                ' step.
                If TmpDataTable.Columns("NByte").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    ' The table, the column name and the target type are all that AlterColumnType
                    ' receives. The result, the two flags and the log entry are set only after it
                    ' returns; with no Try block here, an exception from it leaves this change
                    ' unlogged and ends the whole pass, so the later sections do not run.
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "NByte", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    ' Widening entries name the column first and the table last, for example
                    ' "NByte -> Int32 CalibrationSharedAxes". The add and remove entries lead with
                    ' the table name instead.
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "NByte" & " -> Int32 " & "CalibrationSharedAxes"
                End If
            End If
            ' Checked separately from NByte, so one column can be widened in a call while the
            ' other is already Int32 and left alone. Each widening appends its own log line, for
            ' example "BreakPoint1_Count -> Int32 CalibrationSharedAxes".
            If (TmpDataTable.Columns.Contains("BreakPoint1_Count")) Then
                If TmpDataTable.Columns("BreakPoint1_Count").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "BreakPoint1_Count", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "BreakPoint1_Count" & " -> Int32 " & "CalibrationSharedAxes"
                End If
            End If
            ' BreakPoint1_FormulaID is the only breakpoint column brought back here. A stored
            ' table without BreakPoint1_Label or BreakPoint1_Unit keeps lacking them, and if
            ' nothing else changed the function can still return False for such a table.
            If Not TmpDataTable.Columns.Contains("BreakPoint1_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_FormulaID"
            End If
            ' Open gets False as third argument, the same value as in the creation list above, so
            ' stored and new tables agree on it.
            If Not TmpDataTable.Columns.Contains("Open") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Open"
            End If
            If Not TmpDataTable.Columns.Contains("ELFVarType") Then
                TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field ELFVarType"
            End If
            ' The Notes back-fill here adds the column without touching the stored rows, the same
            ' as for CalibrationFormulas and CalibrationTypes, whereas the Notes back-fills from
            ' CalibrationLimits onward loop over the rows and write "" into each.
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Notes"
            End If

            If Not TmpDataTable.Columns.Contains("BreakPoint1_Monotonicity") Then
                ' The default of 1 matches the creation list, so rows added later to a stored
                ' table and to a new table start with the same value.
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_Monotonicity"
            End If

            ' Runs only for a table loaded from storage. A table built earlier in this call does
            ' not pass through this step.
            AddChannelFlagColumns(TmpDataTable, True)
        End If

        '"CalibrationTypes"
        If _device.DeviceDataSet.Tables.Contains("CalibrationTypes") AndAlso Not _device.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("ID") Then
            ' A stored CalibrationTypes without an ID column is thrown away with all its rows, not
            ' migrated. The creation check right below then rebuilds it empty in this same call,
            ' so this removal must stay ahead of that check. Tables.Remove raises an
            ' ArgumentException when the table takes part in a DataRelation, so this relies on the
            ' stored table carrying none.
            _device.DeviceDataSet.Tables.Remove("CalibrationTypes")
            ' The removal logs its own line, and the create block just below logs another, so a
            ' dropped table shows up in the log as "remove table CalibrationTypes" immediately
            ' followed by "add table CalibrationTypes". The function returns True in that case
            ' even if no other table changed.
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table CalibrationTypes"
        End If
        'end delete CalibrationTypes

        If Not _device.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            ' ID comes first in the rebuilt layout; it is the column whose absence triggered the
            ' drop above, so a table built here passes that test on the next call and is not
            ' dropped again.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationTypes")
            TmpDataTable.Columns.Add(AggiungiCampo("ID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Size", 10))
            ' Category is created without a third argument, and on a new table there are no rows,
            ' so the per-row value written by the back-fill below is never applied to a freshly
            ' built table.
            TmpDataTable.Columns.Add(AggiungiCampo("Category", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("IsArray", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("UseMaxSize", 1, True))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))

            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationTypes"
        Else
            ' Reached only when CalibrationTypes exists and already has ID: a table without ID was
            ' removed above, and the branch before this Else then built a fresh one, so execution
            ' never comes here for it in the same call.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationTypes")
            ' FactoryName, Address and Size are each added when absent and each logged with the
            ' fixed prefix "CalibrationTypes", not TmpDataTable.TableName, though the two name the
            ' same table here.
            If Not TmpDataTable.Columns.Contains("FactoryName") Then
                TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "CalibrationTypes add field FactoryName"
            End If
            If Not TmpDataTable.Columns.Contains("Address") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "CalibrationTypes add field Address"
            End If
            If Not TmpDataTable.Columns.Contains("Size") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Size", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "CalibrationTypes add field Size"
            End If
            ' The Category column is added first and only then filled row by row, because the loop
            ' writes through the column name and needs the column to exist. On an empty stored
            ' table the loop body never runs, yet the column is still added, True is returned and
            ' the add is logged once.
            If Not TmpDataTable.Columns.Contains("Category") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Category", 4))
                For Each rrow As DataRow In TmpDataTable.Rows
                    ' Rows stored before Category existed are all classed as
                    ' SoftwareCategory.free. The column is added without a default argument, so
                    ' the value is written row by row.
                    rrow("Category") = LandaVik.LorneNex.SoftwareCategory.free
                    ' Setting the flag inside the loop repeats what the lines after the loop do;
                    ' with zero rows the loop does not run, and the assignment after it still sets
                    ' the flag.
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "CalibrationTypes add field Category"
            End If
            ' Validated is added before its loop for the same reason as Category: each row write
            ' needs the column to exist. For example, three stored rows end with Validated = False
            ' and produce one log line, "CalibrationTypes add field Validated".
            If Not TmpDataTable.Columns.Contains("Validated") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
                For Each rrow As DataRow In TmpDataTable.Rows
                    ' Rows already stored count as not validated. The value is written explicitly
                    ' because the column is added without a default argument.
                    rrow("Validated") = False
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "CalibrationTypes add field Validated"
            End If
            ' CalibrationTypes never gets IsArray or UseMaxSize back-filled here, although the
            ' layout above has them, so a stored table that lacks them stays without them.
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "CalibrationTypes add field Notes"
            End If

            ' Whatever AddChannelFlagColumns changes is not counted in this function's return
            ' value, because only this method assigns EnsureCalibrationSchema. The Boolean passed
            ' is True for every table in this method except CalibrationValues.
            AddChannelFlagColumns(TmpDataTable, True)
        End If

        '"Groups"
        If _device.DeviceDataSet.Tables.Contains("Groups") AndAlso Not _device.DeviceDataSet.Tables("Groups").Columns.Contains("VarNameL0") Then
            ' Groups has no ID check: only a missing VarNameL0 drops it. A stored Groups table
            ' that has VarNameL0 but lacks ID or VarNameL1 is kept as it is, since the Else branch
            ' below adds only DescL0, DescL1 and Visible.
            _device.DeviceDataSet.Tables.Remove("Groups")
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table Groups"
        End If
        'end delete Groups

        If Not _device.DeviceDataSet.Tables.Contains("Groups") Then
            ' Groups is the only table here with a Visible column, and its section has no Notes or
            ' Validated column and no AddChannelFlagColumns or ConvertSignedColumnToBoolean call.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("Groups")
            TmpDataTable.Columns.Add(AggiungiCampo("ID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL1", 10))
            ' Visible is created without a third argument; rows added to a new Groups table do not
            ' go through the True fill that the back-fill below applies to stored rows.
            TmpDataTable.Columns.Add(AggiungiCampo("Visible", 1))
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table Groups"
        Else
            ' DescL0 and DescL1 are added as a pair, keyed only on DescL0. This assumes a stored
            ' Groups table never has DescL1 without DescL0; otherwise the second Add raises a
            ' DuplicateNameException.
            If Not _device.DeviceDataSet.Tables("Groups").Columns.Contains("DescL0") Then
                ' Tables("Groups") is looked up by name on every use in this branch rather than
                ' through TmpDataTable, which at this point still refers to the CalibrationTypes
                ' table set in the previous section.
                _device.DeviceDataSet.Tables("Groups").Columns.Add(AggiungiCampo("DescL0", 10))
                _device.DeviceDataSet.Tables("Groups").Columns.Add(AggiungiCampo("DescL1", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                ' One log line covers both columns added in this branch, "Groups add field DescL0
                ' DescL1", rather than one line per column as elsewhere.
                _device.ModificaInizialeStruttura_string &= vbCrLf & "Groups add field DescL0 DescL1"
            End If
            ' Visible is added first and then filled in each stored row. On an empty Groups table
            ' nothing is written, but the column is still added and logged as "Groups add field
            ' Visible".
            If Not _device.DeviceDataSet.Tables("Groups").Columns.Contains("Visible") Then
                _device.DeviceDataSet.Tables("Groups").Columns.Add(AggiungiCampo("Visible", 1))
                ' Groups already stored get Visible = True, so they stay shown after the column
                ' appears. The column itself is added without a default argument.
                For Each rrow As DataRow In _device.DeviceDataSet.Tables("Groups").Rows
                    rrow("Visible") = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "Groups add field Visible"
            End If
        End If

        '"CalibrationScalings"
        If _device.DeviceDataSet.Tables.Contains("CalibrationScalings") Then
            ' All three Or terms are evaluated, which is safe only because the outer If has
            ' already shown the table exists. A missing column drops the whole table and its rows,
            ' and the creation block after this If rebuilds it empty.
            If Not _device.DeviceDataSet.Tables("CalibrationScalings").Columns.Contains("RangeCorrectionModeForEquiSpacedBP") _
                Or Not _device.DeviceDataSet.Tables("CalibrationScalings").Columns.Contains("EquiSpacedBPCount") Or Not _device.DeviceDataSet.Tables("CalibrationScalings").Columns.Contains("ID") Then
                ' For example, a stored table that has ID and EquiSpacedBPCount but no
                ' RangeCorrectionModeForEquiSpacedBP makes the first Or term True, so it is
                ' removed, logged as "remove table CalibrationScalings", and rebuilt below with
                ' all ten layout columns and no rows.
                _device.DeviceDataSet.Tables.Remove("CalibrationScalings")
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table CalibrationScalings"
            Else
                ' CalibrationTypeID is removed only from a table that passed the check above. The
                ' rebuilt layout below never has this column.
                If (_device.DeviceDataSet.Tables("CalibrationScalings").Columns.Contains("CalibrationTypeID")) Then
                    ' Removing the column also discards its values in every stored row. The check
                    ' runs on each call, so a table that has already lost CalibrationTypeID is
                    ' skipped and nothing is logged for it.
                    _device.DeviceDataSet.Tables("CalibrationScalings").Columns.Remove("CalibrationTypeID")
                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "CalibrationScalings remove field CalibrationTypeID"
                End If

                ' TmpDataTable is assigned only after the CalibrationTypeID removal, which went
                ' through Tables("CalibrationScalings") directly; both refer to the same table
                ' object, so the widening below sees the column set after that removal.
                TmpDataTable = _device.DeviceDataSet.Tables("CalibrationScalings")
                If (TmpDataTable.Columns.Contains("EquiSpacedBPCount")) Then
                    ' Same exact-Int16 widening as for NByte. An Int32 column is left untouched.
                    If TmpDataTable.Columns("EquiSpacedBPCount").DataType.Equals(System.Type.GetType("System.Int16")) Then
                        ' On a stored table whose EquiSpacedBPCount is Int16, this widening and
                        ' the CalibrationTypeID removal can both happen in the same call, logged
                        ' in that order, the removal first.
                        DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "EquiSpacedBPCount", System.Type.GetType("System.Int32"))

                        EnsureCalibrationSchema = True
                        _device.LogicallyDeclaredChangeFlag = True
                        _device.ModificaInizialeStruttura = True
                        _device.ModificaInizialeStruttura_string &= vbCrLf & "EquiSpacedBPCount" & " -> Int32 " & "CalibrationScalings"
                    End If
                End If
            End If
        End If
        ' This block is also reached right after the removal above, so a dropped
        ' CalibrationScalings is rebuilt empty in the same call. This layout has no Validated or
        ' Notes column.
        If Not _device.DeviceDataSet.Tables.Contains("CalibrationScalings") Then
            ' Scalings has no AddChannelFlagColumns or ConvertSignedColumnToBoolean step and no
            ' back-fill of any layout column. Apart from the three columns in the drop test, a
            ' stored table lacking, for instance, LimitType or G2 stays without it.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationScalings")
            TmpDataTable.Columns.Add(AggiungiCampo("ID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno da 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("LimitType", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("LimitMode", 3))  'numerico intero senza segno da 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("RangeCorrectionModeForEquiSpacedBP", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("EquiSpacedBPCount", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("G1", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("O1", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("G2", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("O2", 7.0#))
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationScalings"
        End If

        '"Increments"
        If Not _device.DeviceDataSet.Tables.Contains("Increments") Then
            ' Increments is only created when absent. A stored Increments table is never checked
            ' or altered here.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("Increments")
            ' Apart from this creation entry, no log line is ever produced for Increments; once
            ' the table exists this section does nothing on later calls.
            TmpDataTable.Columns.Add(AggiungiCampo("ID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno da 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("AlgebraicSmallIncrement", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("AlgebraicLargeIncrement", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("PercentageSmallIncrement", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("PercentageLargeIncrement", 7.0#))
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table Increments"
        End If

        '"CalibrationLimits"
        If _device.DeviceDataSet.Tables.Contains("CalibrationLimits") AndAlso ((Not _device.DeviceDataSet.Tables("CalibrationLimits").Columns.Contains("FactoryName")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationLimits").Columns.Contains("GroupID"))) Then
            ' CalibrationLimits without FactoryName or GroupID is dropped with its rows and
            ' rebuilt empty just below. The AndAlso keeps Tables("CalibrationLimits") from being
            ' read when the table is absent, because the indexer returns Nothing for an unknown
            ' name.
            _device.DeviceDataSet.Tables.Remove("CalibrationLimits")
            ' Both Or terms are evaluated after the table is known to exist, so their column
            ' lookups are on a real table. A stored table lacking only GroupID makes the second
            ' term True, is removed with its rows and is rebuilt below.
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table CalibrationLimits"
        End If
        'end delete

        If Not _device.DeviceDataSet.Tables.Contains("CalibrationLimits") Then
            ' The limits layout has 22 columns and, unlike the value, curve, map and cuboid
            ' layouts, no OffsetBit, Signed, ELFVarType, Exportable, IsArray or UseMaxSize, and
            ' only MinEdit and MaxEdit instead of four range columns.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationLimits")
            TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetByte", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("GroupID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno da 1 byte
            ' No widening step looks at NByte in a stored CalibrationLimits, and none looks at
            ' NByte in CalibrationValues either; the Int16-to-Int32 step is applied only to
            ' CalibrationSharedAxes, CalibrationCurves, CalibrationMaps and CalibrationCuboids.
            TmpDataTable.Columns.Add(AggiungiCampo("NByte", 4))  'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("XD1", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("XD2", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("ZN1", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("ZN2", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))

            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationLimits"
        Else
            ' A kept CalibrationLimits only gains Open, Validated and Notes. The other columns of
            ' the layout above are assumed present, since FactoryName and GroupID have already
            ' been checked.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationLimits")

            ' Open is added with False as third argument, as in the creation list.
            ' CalibrationLimits gets no AddChannelFlagColumns call after these back-fills, unlike
            ' the sections that follow.
            If Not TmpDataTable.Columns.Contains("Open") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Open"
            End If
            If Not TmpDataTable.Columns.Contains("Validated") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
                For Each rrow As DataRow In TmpDataTable.Rows
                    ' Rows already stored are marked as not validated, as in CalibrationTypes.
                    rrow("Validated") = False
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Validated"
            End If
            ' The column is added before the loop because each row write names it. With two stored
            ' rows, both get "" in Notes, ModificaInizialeStruttura is set in each pass, and one
            ' line "CalibrationLimits add field Notes" is appended.
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                For Each rrow As DataRow In TmpDataTable.Rows
                    ' Existing rows get an empty string written into Notes, matching the ""
                    ' default the column carries for rows added later.
                    rrow("Notes") = ""
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Notes"
            End If
        End If

        '"CalibrationValues"
        If _device.DeviceDataSet.Tables.Contains("CalibrationValues") AndAlso ((Not _device.DeviceDataSet.Tables("CalibrationValues").Columns.Contains("FactoryName")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationValues").Columns.Contains("Var_Min")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationValues").Columns.Contains("NByteSingleValue")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationValues").Columns.Contains("GroupID"))) Then
            ' CalibrationValues missing any of FactoryName, Var_Min, NByteSingleValue or GroupID
            ' is dropped with all its rows. The creation check right after rebuilds it empty.
            _device.DeviceDataSet.Tables.Remove("CalibrationValues")
            ' For example, a stored table that has FactoryName, Var_Min and GroupID but not
            ' NByteSingleValue makes the third Or term True; the log then gains "remove table
            ' CalibrationValues" followed at once by "add table CalibrationValues", and all stored
            ' rows are gone.
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table CalibrationValues"
        End If
        If Not _device.DeviceDataSet.Tables.Contains("CalibrationValues") Then
            ' The value layout is the only one with NBit and SubType, and it has no Var_Label,
            ' Var_ReferenceChannel, Var_IncrementID or breakpoint columns, unlike
            ' CalibrationCurves, CalibrationMaps and CalibrationCuboids.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationValues")
            TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetByte", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetBit", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("GroupID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno da 1 byte
            ' SubType gets 0 as third argument, the same as in its back-fill for stored tables, so
            ' both paths agree.
            TmpDataTable.Columns.Add(AggiungiCampo("SubType", 3, 0))  'numerico intero senza segno da 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByte", 4))  'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByteSingleValue", 3))
            ' NBit is not back-filled for stored tables. A kept CalibrationValues that lacks NBit
            ' stays without it, because NBit is not part of the drop test either.
            TmpDataTable.Columns.Add(AggiungiCampo("NBit", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("Signed", 1))  'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))  'Enumerativo
            TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MaxEdit", 7.0#))

            ' In CalibrationValues, IsArray and UseMaxSize default to False. SharedAxes,
            ' CalibrationTypes, Curves, Maps and Cuboids default them to True.
            TmpDataTable.Columns.Add(AggiungiCampo("IsArray", 1, False))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("UseMaxSize", 1, False))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))

            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationValues"
        Else
            ' Only a table kept from storage goes through this conversion. A freshly built table
            ' gets Signed from AggiungiCampo in the layout above.
            ConvertSignedColumnToBoolean("CalibrationValues")

            ' ConvertSignedColumnToBoolean is given the table name, not a reference, and the table
            ' is only looked up here after that call returns, so TmpDataTable holds whatever table
            ' DeviceDataSet has under this name once the conversion is done.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationValues")
            ' Var_FormulaID is the only Var_ column back-filled for stored value tables; the other
            ' Var_ columns of the layout are not checked, apart from Var_Min, which the drop test
            ' requires.
            If Not TmpDataTable.Columns.Contains("Var_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Var_FormulaID"
            End If
            ' Missing Exportable is added with default True, the same default the ElseIf below
            ' forces onto an existing column.
            If Not TmpDataTable.Columns.Contains("Exportable") Then
                ' Adding Exportable and resetting its default are mutually exclusive in one call:
                ' a freshly added column is not inspected by the ElseIf, so at most one Exportable
                ' log line per table per call.
                TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Exportable"
            ElseIf Not CBool(TmpDataTable.Columns("Exportable").DefaultValue) Then
                ' Exportable already exists but defaults to False, so only the default is
                ' switched. Values already stored in rows stay as they are, and only rows added
                ' later start as exportable. CBool raises on a DBNull default, so the stored
                ' column must carry a default that converts to Boolean.
                TmpDataTable.Columns("Exportable").DefaultValue = True
                ' For example, a stored column whose default converts to False takes this branch
                ' and logs "CalibrationValues field default value Exportable". On the next call
                ' CBool(True) is True, so Not gives False, the ElseIf is skipped and nothing more
                ' is logged for it.
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " field default value Exportable"
            End If
            If Not TmpDataTable.Columns.Contains("Open") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Open"
            End If
            If Not TmpDataTable.Columns.Contains("ELFVarType") Then
                TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field ELFVarType"
            End If
            ' SubType gets the same third argument of 0 as in the creation list above, so stored
            ' and new tables agree on it.
            If Not TmpDataTable.Columns.Contains("SubType") Then
                TmpDataTable.Columns.Add(AggiungiCampo("SubType", 3, 0))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field SubType"
            End If
            ' The Validated column is added first and then every stored row is set to False. On an
            ' empty table only the column is added, with one log line "CalibrationValues add field
            ' Validated".
            If Not TmpDataTable.Columns.Contains("Validated") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Validated") = False
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Validated"
            End If
            ' Notes is filled with "" in each stored row after the column is added, the same
            ' back-fill used for CalibrationLimits, CalibrationCurves, CalibrationMaps and
            ' CalibrationCuboids.
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Notes") = ""
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Notes"
            End If

            ' CalibrationValues passes False here, while SharedAxes, CalibrationTypes, Curves,
            ' Maps and Cuboids pass True.
            AddChannelFlagColumns(TmpDataTable, False)
        End If


        '"CalibrationCurves"
        If _device.DeviceDataSet.Tables.Contains("CalibrationCurves") _
            AndAlso ((Not _device.DeviceDataSet.Tables("CalibrationCurves").Columns.Contains("EquiSpaced")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationCurves").Columns.Contains("Var_Min")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationCurves").Columns.Contains("NByteSingleValue")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationCurves").Columns.Contains("GroupID"))) Then
            ' CalibrationCurves missing any of EquiSpaced, Var_Min, NByteSingleValue or GroupID is
            ' dropped with its rows and rebuilt empty just below.
            _device.DeviceDataSet.Tables.Remove("CalibrationCurves")
            ' For example, a stored curve table that still lacks EquiSpaced triggers this removal
            ' even when it has Var_Min, NByteSingleValue and GroupID; the log gains "remove table
            ' CalibrationCurves" and then "add table CalibrationCurves".
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table CalibrationCurves"
        End If
        If Not _device.DeviceDataSet.Tables.Contains("CalibrationCurves") Then
            ' The curve layout adds EquiSpaced, Var_Label, Var_ReferenceChannel and
            ' Var_IncrementID to the value columns and has one breakpoint block, with
            ' BreakPoint1_FactoryName that CalibrationSharedAxes lacks.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationCurves")
            TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetByte", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetBit", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("GroupID", 10))  'nuova
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno da 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByte", 4))  'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByteSingleValue", 3))
            ' EquiSpaced is created without a third argument. Since the drop test above requires
            ' it, a kept curve table always has it, and no back-fill for it is needed.
            TmpDataTable.Columns.Add(AggiungiCampo("EquiSpaced", 1))  'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Signed", 1))  'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))  'Enumerativo
            TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL1", 10))

            TmpDataTable.Columns.Add(AggiungiCampo("Var_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MaxEdit", 7.0#))
            ' Var_ReferenceChannel and Var_Label are not back-filled for stored curve tables; only
            ' Var_FormulaID and Var_IncrementID among the Var_ columns are.
            TmpDataTable.Columns.Add(AggiungiCampo("Var_ReferenceChannel", 10))
            ' Var_IncrementID defaults to an empty string. The back-fill for stored tables uses
            ' the same default.
            TmpDataTable.Columns.Add(AggiungiCampo("Var_IncrementID", 10, ""))

            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ReferenceChannel", 10))
            ' Curves carry BreakPoint1_FactoryName. SharedAxes has no such column in its layout.
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Count", 4))   'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))   'numerico intero senza segno a 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("IsArray", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("UseMaxSize", 1, True))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))

            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationCurves"
        Else
            ' The Signed conversion comes before the widenings and column checks of this table, as
            ' for CalibrationValues.
            ConvertSignedColumnToBoolean("CalibrationCurves")

            ' TmpDataTable is looked up after the Signed conversion, so the widenings and
            ' back-fills below act on the table DeviceDataSet holds under this name after that
            ' call.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationCurves")

            ' Exact-Int16 widening, as for CalibrationSharedAxes. Int32 columns are left alone.
            If (TmpDataTable.Columns.Contains("NByte")) Then
                ' The test is an exact type match against Int16. A column of another type, such as
                ' UInt16 or Byte, does not match and is left as it is, with nothing logged for it.
                If TmpDataTable.Columns("NByte").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "NByte", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "NByte" & " -> Int32 " & "CalibrationCurves"
                End If
            End If
            If (TmpDataTable.Columns.Contains("BreakPoint1_Count")) Then
                If TmpDataTable.Columns("BreakPoint1_Count").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "BreakPoint1_Count", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "BreakPoint1_Count" & " -> Int32 " & "CalibrationCurves"
                End If
            End If

            ' Var_FormulaID and BreakPoint1_FormulaID are checked separately, so a stored table
            ' may gain one, both or neither, each with its own log line.
            If Not TmpDataTable.Columns.Contains("Var_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Var_FormulaID"
            End If
            If Not TmpDataTable.Columns.Contains("BreakPoint1_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_FormulaID"
            End If
            ' Var_IncrementID is given "" as third argument, matching the creation list above.
            If Not TmpDataTable.Columns.Contains("Var_IncrementID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Var_IncrementID", 10, ""))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Var_IncrementID"
            End If

            ' As for CalibrationValues, a missing Exportable is added, while an existing one whose
            ' default converts to False only has its default changed; a column whose default is
            ' already True is left untouched and logs nothing.
            If Not TmpDataTable.Columns.Contains("Exportable") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Exportable"
            ElseIf Not CBool(TmpDataTable.Columns("Exportable").DefaultValue) Then
                ' Only the default changes here. Stored rows keep their current Exportable value.
                TmpDataTable.Columns("Exportable").DefaultValue = True
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " field default value Exportable"
            End If
            If Not TmpDataTable.Columns.Contains("Open") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Open"
            End If
            If Not TmpDataTable.Columns.Contains("ELFVarType") Then
                TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field ELFVarType"
            End If
            ' BreakPoint1_FactoryName is added with no third argument, as in the creation list.
            ' CalibrationSharedAxes has no counterpart check, since its layout lacks this column.
            If Not TmpDataTable.Columns.Contains("BreakPoint1_FactoryName") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FactoryName", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_FactoryName"
            End If
            ' The Validated column is added, then each stored row set to False. An empty curve
            ' table gets only the column and one log line.
            If Not TmpDataTable.Columns.Contains("Validated") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Validated") = False
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Validated"
            End If
            ' Existing curve rows get "" written into Notes, one row at a time, after the column
            ' is added.
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Notes") = ""
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Notes"
            End If
            ' Monotonicity is given 1 as third argument, the same value as in the creation list
            ' and in the SharedAxes, Maps and Cuboids back-fills.
            If Not TmpDataTable.Columns.Contains("BreakPoint1_Monotonicity") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_Monotonicity"
            End If

            ' Called after all back-fills, so AddChannelFlagColumns sees the curve table with
            ' every column added in this branch. Changes it makes do not affect the value returned
            ' here.
            AddChannelFlagColumns(TmpDataTable, True)
        End If

        '"CalibrationMaps"
        If _device.DeviceDataSet.Tables.Contains("CalibrationMaps") AndAlso ((Not _device.DeviceDataSet.Tables("CalibrationMaps").Columns.Contains("EquiSpaced")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationMaps").Columns.Contains("Var_Min")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationMaps").Columns.Contains("NByteSingleValue")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationMaps").Columns.Contains("GroupID"))) Then
            ' CalibrationMaps uses the same drop rule as Curves: a missing EquiSpaced, Var_Min,
            ' NByteSingleValue or GroupID loses all rows, and the table is rebuilt empty below.
            _device.DeviceDataSet.Tables.Remove("CalibrationMaps")
            ' The map drop test is the same four columns as for curves, so a stored map table
            ' missing EquiSpaced, for example, is removed and logged as "remove table
            ' CalibrationMaps" before the rebuild.
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table CalibrationMaps"
        End If
        If Not _device.DeviceDataSet.Tables.Contains("CalibrationMaps") Then
            ' The map layout has two breakpoint blocks, BreakPoint1 and BreakPoint2, each with
            ' FactoryName, Count and Monotonicity, on top of the same value and Var_ columns as
            ' the curve layout.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationMaps")
            TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetByte", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetBit", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("GroupID", 10))   'nuova
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno da 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByte", 4))  'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByteSingleValue", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("EquiSpaced", 1))  'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Signed", 1))  'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))  'Enumerativo
            TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL1", 10))

            TmpDataTable.Columns.Add(AggiungiCampo("Var_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_ReferenceChannel", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_IncrementID", 10, ""))

            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ReferenceChannel", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Count", 4))   'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))   'numerico intero senza segno a 1 byte
            ' Maps repeat the BreakPoint1 column set for BreakPoint2, including FactoryName, Count
            ' and Monotonicity. Any change to one set usually belongs in the other and in the
            ' back-fill checks below.
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_ReferenceChannel", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Count", 4))   'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))   'numerico intero senza segno a 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("IsArray", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("UseMaxSize", 1, True))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))

            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationMaps"
        Else
            ConvertSignedColumnToBoolean("CalibrationMaps")

            ' TmpDataTable is read after ConvertSignedColumnToBoolean, as in the value and curve
            ' sections, so the steps below work on the table held under this name after the
            ' conversion.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationMaps")
            ' Three widenings for Maps: NByte, BreakPoint1_Count and BreakPoint2_Count. Each
            ' applies only to a column that is exactly Int16.
            If (TmpDataTable.Columns.Contains("NByte")) Then
                ' For example, a stored map table with NByte and BreakPoint2_Count as Int16 and
                ' BreakPoint1_Count already Int32 gets two widenings and two log lines, for NByte
                ' and BreakPoint2_Count, in that order.
                If TmpDataTable.Columns("NByte").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "NByte", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "NByte" & " -> Int32 " & "CalibrationMaps"
                End If
            End If
            If (TmpDataTable.Columns.Contains("BreakPoint1_Count")) Then
                If TmpDataTable.Columns("BreakPoint1_Count").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "BreakPoint1_Count", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "BreakPoint1_Count" & " -> Int32 " & "CalibrationMaps"
                End If
            End If
            ' BreakPoint2_Count is widened only when present and exactly Int16. A stored map table
            ' lacking it is not given one, since no back-fill below adds BreakPoint2_Count.
            If (TmpDataTable.Columns.Contains("BreakPoint2_Count")) Then
                If TmpDataTable.Columns("BreakPoint2_Count").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "BreakPoint2_Count", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "BreakPoint2_Count" & " -> Int32 " & "CalibrationMaps"
                End If
            End If

            ' Only the FormulaID columns of the Var_ and the two breakpoint blocks are
            ' back-filled; the other breakpoint columns of the layout are not checked for stored
            ' map tables.
            If Not TmpDataTable.Columns.Contains("Var_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Var_FormulaID"
            End If

            If Not TmpDataTable.Columns.Contains("BreakPoint1_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_FormulaID"
            End If

            If Not TmpDataTable.Columns.Contains("BreakPoint2_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint2_FormulaID"
            End If

            If Not TmpDataTable.Columns.Contains("Var_IncrementID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Var_IncrementID", 10, ""))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Var_IncrementID"
            End If

            ' The Exportable handling is the same as for values and curves: add when absent,
            ' otherwise reset a default that converts to False, and leave a True default alone.
            If Not TmpDataTable.Columns.Contains("Exportable") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Exportable"
            ElseIf Not CBool(TmpDataTable.Columns("Exportable").DefaultValue) Then
                ' Existing Exportable values in stored rows stay untouched. Only the default for
                ' new rows becomes True.
                TmpDataTable.Columns("Exportable").DefaultValue = True
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " field default value Exportable"
            End If
            If Not TmpDataTable.Columns.Contains("Open") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Open"
            End If
            If Not TmpDataTable.Columns.Contains("ELFVarType") Then
                TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field ELFVarType"
            End If

            ' The two breakpoint FactoryName columns are checked separately, so a stored map table
            ' can gain just BreakPoint2_FactoryName and log only that one.
            If Not TmpDataTable.Columns.Contains("BreakPoint1_FactoryName") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FactoryName", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_FactoryName"
            End If

            If Not TmpDataTable.Columns.Contains("BreakPoint2_FactoryName") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FactoryName", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint2_FactoryName"
            End If

            ' As in the other sections with this back-fill, the column is added and then every
            ' stored row set to False; with no rows only the column and its log line result.
            If Not TmpDataTable.Columns.Contains("Validated") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Validated") = False
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Validated"
            End If
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Notes") = ""
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Notes"
            End If
            If Not TmpDataTable.Columns.Contains("BreakPoint1_Monotonicity") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_Monotonicity"
            End If
            ' BreakPoint2_Monotonicity gets the same third argument of 1 as
            ' BreakPoint1_Monotonicity and as the creation list.
            If Not TmpDataTable.Columns.Contains("BreakPoint2_Monotonicity") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint2_Monotonicity"
            End If

            ' Runs after every map back-fill, with True, as for curves and cuboids.
            AddChannelFlagColumns(TmpDataTable, True)
        End If


        '"CalibrationCuboids"
        If _device.DeviceDataSet.Tables.Contains("CalibrationCuboids") AndAlso ((Not _device.DeviceDataSet.Tables("CalibrationCuboids").Columns.Contains("Var_Min")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationCuboids").Columns.Contains("NByteSingleValue")) _
            Or (Not _device.DeviceDataSet.Tables("CalibrationCuboids").Columns.Contains("GroupID")) _
            Or _device.DeviceDataSet.Tables("CalibrationCuboids").Columns.Contains("EquiSpaced")) Then
            ' For cuboids the presence of EquiSpaced is itself a reason to drop the table, because
            ' the cuboid layout built below has no EquiSpaced column. Curves and Maps work the
            ' other way round: there, a missing EquiSpaced triggers the drop. The stored rows are
            ' lost and the table is rebuilt empty just below.
            _device.DeviceDataSet.Tables.Remove("CalibrationCuboids")
            ' For example, a stored cuboid table with Var_Min, NByteSingleValue and GroupID that
            ' still has EquiSpaced makes only the last term True, so it is removed and rebuilt.
            ' Unlike curves and maps, FactoryName is not part of the cuboid drop test.
            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "remove table CalibrationCuboids"
        End If
        If Not _device.DeviceDataSet.Tables.Contains("CalibrationCuboids") Then
            ' The cuboid layout has three breakpoint blocks; BreakPoint1 and BreakPoint2 are full,
            ' as in maps, and no EquiSpaced column is created, which is why its presence counts as
            ' outdated in the test above.
            TmpDataTable = _device.DeviceDataSet.Tables.Add("CalibrationCuboids")
            TmpDataTable.Columns.Add(AggiungiCampo("FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("CalibrationTypeID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Address", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetByte", 4))
            TmpDataTable.Columns.Add(AggiungiCampo("OffsetBit", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("GroupID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Type", 3))  'numerico intero senza segno da 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByte", 4))  'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("NByteSingleValue", 3))
            TmpDataTable.Columns.Add(AggiungiCampo("Signed", 1))  'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))  'Enumerativo
            TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("VarNameL1", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL0", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("DescL1", 10))

            TmpDataTable.Columns.Add(AggiungiCampo("Var_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_ReferenceChannel", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("Var_IncrementID", 10, ""))

            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_ReferenceChannel", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Count", 4))   'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))   'numerico intero senza segno a 1 byte
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_MaxEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_ReferenceChannel", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FactoryName", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Count", 4))   'numerico intero senza segno a 4 byte
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))   'numerico intero senza segno a 1 byte
            ' BreakPoint3 has no FactoryName, Count or Monotonicity columns in this layout, unlike
            ' BreakPoint1 and BreakPoint2.
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_Label", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_ScalingID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_FormulaID", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_Format", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_Unit", 10))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_Min", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_Max", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_MinEdit", 7.0#))
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_MaxEdit", 7.0#))
            ' BreakPoint3 ends with ReferenceChannel; the cuboid layout then moves on to IsArray,
            ' UseMaxSize, Validated and Notes, the same closing columns as maps and curves.
            TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_ReferenceChannel", 10))

            TmpDataTable.Columns.Add(AggiungiCampo("IsArray", 1, True))   'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("UseMaxSize", 1, True))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
            TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))


            EnsureCalibrationSchema = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table CalibrationCuboids"
        Else
            ConvertSignedColumnToBoolean("CalibrationCuboids")

            ' As in the other tables with a Signed conversion, the table is fetched by name after
            ' that call returns, so later steps act on the table present under this name.
            TmpDataTable = _device.DeviceDataSet.Tables("CalibrationCuboids")
            ' Cuboids widen NByte and the BreakPoint1 and BreakPoint2 counts. BreakPoint3 has no
            ' Count column to widen.
            If (TmpDataTable.Columns.Contains("NByte")) Then
                If TmpDataTable.Columns("NByte").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "NByte", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "NByte" & " -> Int32 " & "CalibrationCuboids"
                End If
            End If
            If (TmpDataTable.Columns.Contains("BreakPoint1_Count")) Then
                If TmpDataTable.Columns("BreakPoint1_Count").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "BreakPoint1_Count", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "BreakPoint1_Count" & " -> Int32 " & "CalibrationCuboids"
                End If
            End If
            ' BreakPoint2_Count is widened only when present and exactly Int16; there is no
            ' BreakPoint3 widening, since the layout has no BreakPoint3_Count.
            If (TmpDataTable.Columns.Contains("BreakPoint2_Count")) Then
                If TmpDataTable.Columns("BreakPoint2_Count").DataType.Equals(System.Type.GetType("System.Int16")) Then
                    DataSetUtilitiesModule.AlterColumnType(TmpDataTable, "BreakPoint2_Count", System.Type.GetType("System.Int32"))

                    EnsureCalibrationSchema = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & "BreakPoint2_Count" & " -> Int32 " & "CalibrationCuboids"
                End If
            End If

            ' Each FormulaID check for Var_ and the three breakpoints stands alone, so a stored
            ' cuboid table gains exactly the FormulaID columns it lacks, each with its own log
            ' line.
            If Not TmpDataTable.Columns.Contains("Var_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Var_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Var_FormulaID"
            End If

            If Not TmpDataTable.Columns.Contains("BreakPoint1_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_FormulaID"
            End If

            If Not TmpDataTable.Columns.Contains("BreakPoint2_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint2_FormulaID"
            End If

            ' For BreakPoint3 only FormulaID is brought back on stored cuboids, in line with the
            ' reduced BreakPoint3 column set above.
            If Not TmpDataTable.Columns.Contains("BreakPoint3_FormulaID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint3_FormulaID", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint3_FormulaID"
            End If

            ' Var_IncrementID gets "" as third argument, as in the creation list and in the curve
            ' and map back-fills.
            If Not TmpDataTable.Columns.Contains("Var_IncrementID") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Var_IncrementID", 10, ""))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Var_IncrementID"
            End If

            If Not TmpDataTable.Columns.Contains("Exportable") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Exportable", 1, True))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Exportable"
            ElseIf Not CBool(TmpDataTable.Columns("Exportable").DefaultValue) Then
                ' As with Values, Curves and Maps, only the column default is switched, and rows
                ' already stored keep their value.
                TmpDataTable.Columns("Exportable").DefaultValue = True
                ' For example, a stored cuboid table whose Exportable default converts to False
                ' logs "CalibrationCuboids field default value Exportable" once; from the next
                ' call on, the True default makes the ElseIf test False.
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " field default value Exportable"
            End If
            If Not TmpDataTable.Columns.Contains("Open") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Open", 1, False))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Open"
            End If
            If Not TmpDataTable.Columns.Contains("ELFVarType") Then
                TmpDataTable.Columns.Add(AggiungiCampo("ELFVarType", 2, 0))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field ELFVarType"
            End If

            ' Only BreakPoint1 and BreakPoint2 get a FactoryName back-fill here; no
            ' BreakPoint3_FactoryName exists in the layout.
            If Not TmpDataTable.Columns.Contains("BreakPoint1_FactoryName") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_FactoryName", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_FactoryName"
            End If
            If Not TmpDataTable.Columns.Contains("BreakPoint2_FactoryName") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_FactoryName", 10))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint2_FactoryName"
            End If

            ' The Validated column is added, then each stored cuboid row set to False, as in the
            ' other sections with this back-fill.
            If Not TmpDataTable.Columns.Contains("Validated") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Validated", 1))    'si,no
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Validated") = False
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Validated"
            End If
            ' Notes is filled with "" in every stored cuboid row after the column is added.
            If Not TmpDataTable.Columns.Contains("Notes") Then
                TmpDataTable.Columns.Add(AggiungiCampo("Notes", 10, ""))
                For Each rrow As DataRow In TmpDataTable.Rows
                    rrow("Notes") = ""
                    _device.ModificaInizialeStruttura = True
                Next
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field Notes"
            End If
            ' BreakPoint1_Monotonicity and BreakPoint2_Monotonicity are checked one by one, so a
            ' table can gain either or both, each logged separately.
            If Not TmpDataTable.Columns.Contains("BreakPoint1_Monotonicity") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint1_Monotonicity"
            End If
            If Not TmpDataTable.Columns.Contains("BreakPoint2_Monotonicity") Then
                TmpDataTable.Columns.Add(AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))
                EnsureCalibrationSchema = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & TmpDataTable.TableName & " add field BreakPoint2_Monotonicity"
            End If

            ' The last step of the pass; nothing after it changes the data set, so the value
            ' returned below covers every section except what AddChannelFlagColumns and
            ' ConvertSignedColumnToBoolean themselves change.
            AddChannelFlagColumns(TmpDataTable, True)
        End If

        ' True if any section above recorded a change. Otherwise this is the initial False of the
        ' function result.
        Return EnsureCalibrationSchema
    End Function


End Class
End Namespace
