Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits UserControl

    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are DatabaseFileName, SaveDialogMacro's
    ''' result and MyDataSet, and its only output is the written file, so callers see a failure only
    ''' as an exception.
    ''' </summary>
    Public Sub ExportToSymbolDatabaseCode()
        ' This local is what SaveDialogMacro receives and what WriteXml uses later.
        ' DatabaseFileName itself is never assigned in this method.
        Dim FileName As String = DatabaseFileName
        ' Nothing is built or written unless SaveDialogMacro returns True. The file is written to
        ' FileName as it stands after that call.
        If SaveDialogMacro(FileName) Then
            'A dataset object is created to store tables.
            Dim MyDesignDataSet As New DataSet
            ' This one variable is reused for each new column. Each Add keeps the instance just
            ' created, so reassigning it afterwards does not affect earlier columns.
            Dim Column As DataColumn 'To create columns.
            '
            'Symbol Table
            '
            Dim MySymbolsTable As DataTable
            ' Symbol rows are appended in this order: channels, values, curves, maps, shared axes.
            ' Within each group they follow the source table's row order.
            MySymbolsTable = New DataTable("Symbol")
            ' Add column objects to the table.
            Column = New DataColumn("Description", Type.GetType("System.String"))
            ' Defaults fill any column a row does not set. Strings default to empty, numbers to 0
            ' and flags to False, except the element counts, which default to 1.
            Column.DefaultValue = ""
            ' Columns are added in creation order, and that order becomes the column order in the
            ' written schema and the child element order inside each Symbol row.
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Size", Type.GetType("System.Int32"))
            ' In every source group, Size is taken from NByteSingleValue, the width of one
            ' element.
            Column.DefaultValue = 0
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Signed", Type.GetType("System.Boolean"))
            ' Signed is copied directly from each source's Signed column. No group computes it.
            Column.DefaultValue = False
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Float", Type.GetType("System.Boolean"))
            ' Each group sets Float by comparing ELFVarType with 3, so Float is True only for that
            ' single code and False for every other code.
            Column.DefaultValue = False
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Adjustable", Type.GetType("System.Boolean"))
            ' Adjustable is False only for channel rows. Values, curves, maps and shared axes all
            ' set it to True.
            Column.DefaultValue = False
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Variable_FactoryName", Type.GetType("System.String"))
            ' The Variable_ columns describe the stored quantity. Shared-axis rows leave all six
            ' blank or zero and put their name in Axis1_FactoryName instead.
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Variable_ConversionName", Type.GetType("System.String"))
            ' Holds a scaling ID as text, the same kind of value that the Conversion table stores
            ' in Name. Nothing in this method checks that a matching Conversion row exists.
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Variable_WeakLowerBound", Type.GetType("System.Double"))
            ' Bounds are copied exactly as given. No group checks that the lower bound is less
            ' than the upper bound.
            Column.DefaultValue = 0.0
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Variable_WeakUpperBound", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Variable_Unit", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Variable_Format", Type.GetType("System.String"))
            ' Each group stores format strings only after rewriting 0 to #, never in their source
            ' form.
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Dimension1_ElementCount", Type.GetType("System.Int32"))
            ' A default of 1 means a symbol that sets no count is exported as a single element in
            ' that dimension.
            Column.DefaultValue = 1
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Dimension2_ElementCount", Type.GetType("System.Int32"))
            ' Only maps give Dimension2 a value other than 1. Every other group writes 1
            ' explicitly.
            Column.DefaultValue = 1
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis1_FactoryName", Type.GetType("System.String"))
            ' Curves, maps and shared axes fill the Axis1 fields. Channels and values set them to
            ' empty strings and zeros.
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis1_ConversionName", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis1_WeakLowerBound", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis1_WeakUpperBound", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis1_Unit", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis1_Format", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis2_FactoryName", Type.GetType("System.String"))
            ' Only maps fill the Axis2 fields. Every other group writes empty strings and zeros
            ' here.
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis2_ConversionName", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis2_WeakLowerBound", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis2_WeakUpperBound", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis2_Unit", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("Axis2_Format", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("SharedAxis", Type.GetType("System.Boolean"))
            ' Every group sets SharedAxis and NoAxis explicitly, so these False defaults never
            ' reach a written row.
            Column.DefaultValue = False
            MySymbolsTable.Columns.Add(Column)
            '
            Column = New DataColumn("NoAxis", Type.GetType("System.Boolean"))
            Column.DefaultValue = False
            MySymbolsTable.Columns.Add(Column)
            '
            'Conversion Table
            '
            Dim MyScalingTable As DataTable
            ' Conversion holds one row per scaling, with a numerator gain and offset and a
            ' denominator gain and offset taken from the source columns G1, O1, G2 and O2.
            MyScalingTable = New DataTable("Conversion")
            ' Add column objects to the table.
            Column = New DataColumn("Name", Type.GetType("System.String"))
            Column.DefaultValue = ""
            MyScalingTable.Columns.Add(Column)
            '
            Column = New DataColumn("NumeratorGain", Type.GetType("System.Double"))
            ' The zero defaults matter only for a row that leaves a column unset. The copy loop
            ' below sets all four numbers on every row.
            Column.DefaultValue = 0.0
            MyScalingTable.Columns.Add(Column)
            '
            Column = New DataColumn("NumeratorOffset", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MyScalingTable.Columns.Add(Column)
            '
            Column = New DataColumn("DenominatorGain", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MyScalingTable.Columns.Add(Column)
            '
            Column = New DataColumn("DenominatorOffset", Type.GetType("System.Double"))
            Column.DefaultValue = 0.0
            MyScalingTable.Columns.Add(Column)
            '
            '
            'Insert items on the scaling table
            '
            Dim SingleScalingRow As DataRow
            ' If CalibrationScalings is absent, Conversion keeps its columns but has no rows, and
            ' it is still added and written.
            If MyDataSet.Tables.Contains("CalibrationScalings") Then
                ' The scalings loop looks up the source table by name on every access instead of
                ' using a With block as the symbol groups do. Because the index runs from 0 to
                ' Count - 1, an empty table adds nothing.
                For rowIndex As Integer = 0 To MyDataSet.Tables("CalibrationScalings").Rows.Count - 1
                    ' There is one Conversion row per CalibrationScalings row, in source order.
                    ' Duplicate IDs are copied as they are, because Name carries no unique
                    ' constraint.
                    SingleScalingRow = MyScalingTable.NewRow()
                    ' Name and the four numbers are assigned as raw objects, so each column
                    ' converts the value to its own type and a DBNull source is kept as null.
                    SingleScalingRow("Name") = MyDataSet.Tables("CalibrationScalings").Rows(rowIndex).Item("ID")
                    SingleScalingRow("NumeratorGain") = MyDataSet.Tables("CalibrationScalings").Rows(rowIndex).Item("G1")
                    SingleScalingRow("NumeratorOffset") = MyDataSet.Tables("CalibrationScalings").Rows(rowIndex).Item("O1")
                    SingleScalingRow("DenominatorGain") = MyDataSet.Tables("CalibrationScalings").Rows(rowIndex).Item("G2")
                    SingleScalingRow("DenominatorOffset") = MyDataSet.Tables("CalibrationScalings").Rows(rowIndex).Item("O2")
                    '
                    MyScalingTable.Rows.Add(SingleScalingRow)
                Next
            End If
            '
            'Insert items on the symbols table
            '
            Dim SingleSymbolRow As DataRow
            '
            'channels
            '
            If MyDataSet.Tables.Contains("Channels") Then
                ' Inside each With block, .Rows refers to the source table. SingleSymbolRow always
                ' belongs to MySymbolsTable and is added only after every column for it has been
                ' set.
                With MyDataSet.Tables("Channels")
                    For rowIndex As Integer = 0 To .Rows.Count - 1
                        ' NewRow returns a detached row that already holds the column defaults, so
                        ' any column left unset keeps its default.
                        SingleSymbolRow = MySymbolsTable.NewRow()
                        ' Size and Signed are passed through as raw objects, and the column
                        ' converts them to Int32 and Boolean. A DBNull source value is stored as
                        ' null, not as the column default of 0 or False.
                        SingleSymbolRow("Size") = .Rows(rowIndex).Item("NByteSingleValue")
                        SingleSymbolRow("Signed") = .Rows(rowIndex).Item("Signed")
                        '
                        SingleSymbolRow("Float") = Convert.ToInt32(.Rows(rowIndex).Item("ELFVarType")) = 3
                        '
                        SingleSymbolRow("Adjustable") = False

                        ' FactoryName is also assigned raw, so a DBNull here is stored as null
                        ' rather than the column default of an empty string.
                        SingleSymbolRow("Variable_FactoryName") = .Rows(rowIndex).Item("FactoryName")
                        '
                        SingleSymbolRow("Variable_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("Channel_ScalingID"))
                        SingleSymbolRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("MinGraph"))
                        SingleSymbolRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("MaxGraph"))
                        ' Convert.ToString turns a DBNull unit into an empty string, so Unit is
                        ' never null, unlike FactoryName.
                        SingleSymbolRow("Variable_Unit") = Convert.ToString(.Rows(rowIndex).Item("Unit"))
                        ' Every 0 in the format string becomes #, wherever it appears: "0.00" is
                        ' written as "#.##" and "00" as "##".
                        SingleSymbolRow("Variable_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("Format")), "0", "#")
                        '
                        Try
                            ' The / operator divides as Double, so the element count is the
                            ' channel's total bytes over the bytes per value: NByte 16 with
                            ' NByteSingleValue 4 gives 4 elements. A missing value fails
                            ' Convert.ToInt32, and a zero divisor gives Infinity or NaN, which the
                            ' Int32 column cannot hold. Both land in the Catch and leave a count
                            ' of 1.
                            SingleSymbolRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(rowIndex).Item("NByte")) / Convert.ToInt32(.Rows(rowIndex).Item("NByteSingleValue"))
                        Catch
                            ' The bare Catch also absorbs any other failure on the division line,
                            ' such as a missing NByte column, and still writes a count of 1.
                            SingleSymbolRow("Dimension1_ElementCount") = 1
                        End Try
                        '
                        SingleSymbolRow("Dimension2_ElementCount") = 1
                        '
                        SingleSymbolRow("Axis1_FactoryName") = ""
                        ' Channels have no axis, so every Axis1 and Axis2 field gets the same
                        ' empty values the column defaults would give.
                        SingleSymbolRow("Axis1_ConversionName") = ""
                        SingleSymbolRow("Axis1_WeakLowerBound") = 0.0
                        SingleSymbolRow("Axis1_WeakUpperBound") = 0.0
                        SingleSymbolRow("Axis1_Unit") = ""
                        SingleSymbolRow("Axis1_Format") = ""
                        '
                        SingleSymbolRow("Axis2_FactoryName") = ""
                        SingleSymbolRow("Axis2_ConversionName") = ""
                        SingleSymbolRow("Axis2_WeakLowerBound") = 0.0
                        SingleSymbolRow("Axis2_WeakUpperBound") = 0.0
                        SingleSymbolRow("Axis2_Unit") = ""
                        SingleSymbolRow("Axis2_Format") = ""
                        '
                        SingleSymbolRow("SharedAxis") = False
                        ' NoAxis is True for every channel row, whatever the source columns hold.
                        SingleSymbolRow("NoAxis") = True
                        '
                        MySymbolsTable.Rows.Add(SingleSymbolRow)
                    Next
                End With
            End If
            '
            'values
            '
            If MyDataSet.Tables.Contains("CalibrationValues") Then
                ' Values are adjustable scalars. Both element counts are 1, both axes are blank,
                ' and the only source-dependent fields are the Variable ones and the flags.
                With MyDataSet.Tables("CalibrationValues")
                    For rowIndex As Integer = 0 To .Rows.Count - 1
                        SingleSymbolRow = MySymbolsTable.NewRow()
                        SingleSymbolRow("Size") = .Rows(rowIndex).Item("NByteSingleValue")
                        SingleSymbolRow("Signed") = .Rows(rowIndex).Item("Signed")
                        '
                        SingleSymbolRow("Float") = Convert.ToInt32(.Rows(rowIndex).Item("ELFVarType")) = 3
                        '
                        SingleSymbolRow("Adjustable") = True
                        '
                        SingleSymbolRow("Variable_FactoryName") = .Rows(rowIndex).Item("FactoryName")
                        '
                        SingleSymbolRow("Variable_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("Var_ScalingID"))
                        ' For values, curves and maps, the weak bounds come from the edit limits,
                        ' Var_MinEdit and Var_MaxEdit. For channels they come from the graph
                        ' limits, MinGraph and MaxGraph.
                        SingleSymbolRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("Var_MinEdit"))
                        SingleSymbolRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("Var_MaxEdit"))
                        SingleSymbolRow("Variable_Unit") = Convert.ToString(.Rows(rowIndex).Item("Var_Unit"))
                        SingleSymbolRow("Variable_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("Var_Format")), "0", "#")
                        '
                        SingleSymbolRow("Dimension1_ElementCount") = 1
                        '
                        SingleSymbolRow("Dimension2_ElementCount") = 1
                        '
                        SingleSymbolRow("Axis1_FactoryName") = ""
                        ' As with channels, the axis fields of a value row are written explicitly
                        ' as blanks.
                        SingleSymbolRow("Axis1_ConversionName") = ""
                        SingleSymbolRow("Axis1_WeakLowerBound") = 0.0
                        SingleSymbolRow("Axis1_WeakUpperBound") = 0.0
                        SingleSymbolRow("Axis1_Unit") = ""
                        SingleSymbolRow("Axis1_Format") = ""
                        '
                        SingleSymbolRow("Axis2_FactoryName") = ""
                        SingleSymbolRow("Axis2_ConversionName") = ""
                        SingleSymbolRow("Axis2_WeakLowerBound") = 0.0
                        SingleSymbolRow("Axis2_WeakUpperBound") = 0.0
                        SingleSymbolRow("Axis2_Unit") = ""
                        SingleSymbolRow("Axis2_Format") = ""
                        '
                        SingleSymbolRow("SharedAxis") = False
                        ' Like channels, every value row gets NoAxis True, because no Type code is
                        ' checked in this group.
                        SingleSymbolRow("NoAxis") = True
                        '
                        MySymbolsTable.Rows.Add(SingleSymbolRow)
                    Next
                End With
            End If
            '
            'curves
            '
            If MyDataSet.Tables.Contains("CalibrationCurves") Then
                ' A curve has one axis, built from the BreakPoint1 columns. Its Dimension1 count
                ' is BreakPoint1_Count, and no Try guards that count, so a DBNull there throws.
                With MyDataSet.Tables("CalibrationCurves")
                    For rowIndex As Integer = 0 To .Rows.Count - 1
                        SingleSymbolRow = MySymbolsTable.NewRow()
                        SingleSymbolRow("Size") = .Rows(rowIndex).Item("NByteSingleValue")
                        SingleSymbolRow("Signed") = .Rows(rowIndex).Item("Signed")
                        '
                        SingleSymbolRow("Float") = Convert.ToInt32(.Rows(rowIndex).Item("ELFVarType")) = 3
                        '
                        SingleSymbolRow("Adjustable") = True
                        '
                        SingleSymbolRow("Variable_FactoryName") = .Rows(rowIndex).Item("FactoryName")
                        '
                        SingleSymbolRow("Variable_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("Var_ScalingID"))
                        ' Unlike the channel element count, nothing catches a DBNull edit limit
                        ' here, so one bad curve row stops the whole export.
                        SingleSymbolRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("Var_MinEdit"))
                        SingleSymbolRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("Var_MaxEdit"))
                        SingleSymbolRow("Variable_Unit") = Convert.ToString(.Rows(rowIndex).Item("Var_Unit"))
                        SingleSymbolRow("Variable_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("Var_Format")), "0", "#")
                        '
                        SingleSymbolRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(rowIndex).Item("BreakPoint1_Count"))
                        '
                        SingleSymbolRow("Dimension2_ElementCount") = 1
                        '
                        SingleSymbolRow("Axis1_FactoryName") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_FactoryName"))
                        ' The axis conversion name is a scaling ID in text form, just like
                        ' Variable_ConversionName, so both can refer to rows of the Conversion
                        ' table.
                        SingleSymbolRow("Axis1_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_ScalingID"))
                        ' Axis1 bounds use the breakpoint edit limits, which parallel the
                        ' Var_MinEdit and Var_MaxEdit limits used for the curve's own values.
                        SingleSymbolRow("Axis1_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint1_MinEdit"))
                        SingleSymbolRow("Axis1_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint1_MaxEdit"))
                        SingleSymbolRow("Axis1_Unit") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_Unit"))
                        SingleSymbolRow("Axis1_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_Format")), "0", "#")
                        '
                        SingleSymbolRow("Axis2_FactoryName") = ""
                        ' Curves have only one axis, so Axis2 is written blank.
                        SingleSymbolRow("Axis2_ConversionName") = ""
                        SingleSymbolRow("Axis2_WeakLowerBound") = 0.0
                        SingleSymbolRow("Axis2_WeakUpperBound") = 0.0
                        SingleSymbolRow("Axis2_Unit") = ""
                        SingleSymbolRow("Axis2_Format") = ""
                        '
                        Dim EType As Integer = Convert.ToInt32(.Rows(rowIndex).Item("Type"))
                        ' SharedAxis is True only for rows from CalibrationSharedAxes. Curves and
                        ' maps always write False here, even when their breakpoints come from a
                        ' shared axis.
                        SingleSymbolRow("SharedAxis") = False
                        ' Only these five Type codes mark a curve as having no axis. The Axis1
                        ' fields above are still copied from BreakPoint1 for them, so NoAxis alone
                        ' tells a reader to ignore those fields.
                        Select Case EType
                            ' For example, a curve with Type 64 gets NoAxis True, while Type 61
                            ' falls through to Case Else and gets False.
                            Case 62, 64, 67, 72, 74
                                SingleSymbolRow("NoAxis") = True
                            Case Else
                                SingleSymbolRow("NoAxis") = False
                        End Select
                        '
                        MySymbolsTable.Rows.Add(SingleSymbolRow)
                    Next
                End With
            End If
            '
            'maps
            '
            If MyDataSet.Tables.Contains("CalibrationMaps") Then
                ' A map fills both axes: Axis1 from the BreakPoint1 columns and Axis2 from the
                ' BreakPoint2 columns, using the same six kinds of field a curve uses for its
                ' single axis.
                With MyDataSet.Tables("CalibrationMaps")
                    For rowIndex As Integer = 0 To .Rows.Count - 1
                        SingleSymbolRow = MySymbolsTable.NewRow()
                        ' A map's Dimension1 and Dimension2 counts come from its two breakpoint
                        ' counts. For example, 16 by 12 breakpoints gives Dimension1_ElementCount
                        ' 16 and Dimension2_ElementCount 12.
                        SingleSymbolRow("Size") = .Rows(rowIndex).Item("NByteSingleValue")
                        SingleSymbolRow("Signed") = .Rows(rowIndex).Item("Signed")
                        '
                        SingleSymbolRow("Float") = Convert.ToInt32(.Rows(rowIndex).Item("ELFVarType")) = 3
                        '
                        SingleSymbolRow("Adjustable") = True
                        '
                        SingleSymbolRow("Variable_FactoryName") = .Rows(rowIndex).Item("FactoryName")
                        '
                        SingleSymbolRow("Variable_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("Var_ScalingID"))
                        SingleSymbolRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("Var_MinEdit"))
                        SingleSymbolRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("Var_MaxEdit"))
                        SingleSymbolRow("Variable_Unit") = Convert.ToString(.Rows(rowIndex).Item("Var_Unit"))
                        SingleSymbolRow("Variable_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("Var_Format")), "0", "#")
                        '
                        SingleSymbolRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(rowIndex).Item("BreakPoint1_Count"))
                        '
                        SingleSymbolRow("Dimension2_ElementCount") = Convert.ToInt32(.Rows(rowIndex).Item("BreakPoint2_Count"))
                        '
                        SingleSymbolRow("Axis1_FactoryName") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_FactoryName"))
                        ' Axis1 is filled exactly as for a curve. The conversions are the same,
                        ' and so are the DBNull failures on the count and the limits.
                        SingleSymbolRow("Axis1_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_ScalingID"))
                        SingleSymbolRow("Axis1_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint1_MinEdit"))
                        SingleSymbolRow("Axis1_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint1_MaxEdit"))
                        SingleSymbolRow("Axis1_Unit") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_Unit"))
                        SingleSymbolRow("Axis1_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_Format")), "0", "#")
                        '
                        SingleSymbolRow("Axis2_FactoryName") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint2_FactoryName"))
                        SingleSymbolRow("Axis2_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint2_ScalingID"))
                        SingleSymbolRow("Axis2_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint2_MinEdit"))
                        SingleSymbolRow("Axis2_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint2_MaxEdit"))
                        SingleSymbolRow("Axis2_Unit") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint2_Unit"))
                        SingleSymbolRow("Axis2_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("BreakPoint2_Format")), "0", "#")
                        '
                        Dim EType As Integer = Convert.ToInt32(.Rows(rowIndex).Item("Type"))
                        SingleSymbolRow("SharedAxis") = False
                        ' This list is separate from the one for curves. A code that means no axis
                        ' for maps has to be added here too, not only in the curves list.
                        Select Case EType
                            ' For example, a map with Type 65 gets NoAxis True, while Type 66 is
                            ' not listed and gets False.
                            Case 63, 65, 68, 73, 75
                                SingleSymbolRow("NoAxis") = True
                            Case Else
                                SingleSymbolRow("NoAxis") = False
                        End Select
                        ' A map row joins the table only here. If any earlier assignment throws,
                        ' the partly filled row is never added and the export ends without
                        ' writing.
                        MySymbolsTable.Rows.Add(SingleSymbolRow)
                    Next
                End With
            End If
            '
            'axes
            '
            If MyDataSet.Tables.Contains("CalibrationSharedAxes") Then
                ' A shared axis describes only an axis. Its name, scaling, limits, unit and format
                ' go into the Axis1 fields, and Dimension1 is its breakpoint count.
                With MyDataSet.Tables("CalibrationSharedAxes")
                    For rowIndex As Integer = 0 To .Rows.Count - 1
                        SingleSymbolRow = MySymbolsTable.NewRow()
                        SingleSymbolRow("Size") = .Rows(rowIndex).Item("NByteSingleValue")
                        SingleSymbolRow("Signed") = .Rows(rowIndex).Item("Signed")
                        '
                        SingleSymbolRow("Float") = Convert.ToInt32(.Rows(rowIndex).Item("ELFVarType")) = 3
                        '
                        SingleSymbolRow("Adjustable") = True
                        '
                        SingleSymbolRow("Variable_FactoryName") = ""
                        SingleSymbolRow("Variable_ConversionName") = ""
                        SingleSymbolRow("Variable_WeakLowerBound") = 0.0
                        SingleSymbolRow("Variable_WeakUpperBound") = 0.0
                        SingleSymbolRow("Variable_Unit") = ""
                        SingleSymbolRow("Variable_Format") = ""
                        '
                        SingleSymbolRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(rowIndex).Item("BreakPoint1_Count"))
                        '
                        SingleSymbolRow("Dimension2_ElementCount") = 1
                        '
                        SingleSymbolRow("Axis1_FactoryName") = Convert.ToString(.Rows(rowIndex).Item("FactoryName"))
                        ' Except for the name, which comes from the row's own FactoryName, the
                        ' Axis1 fields come from BreakPoint1 columns just as they do for curves.
                        SingleSymbolRow("Axis1_ConversionName") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_ScalingID"))
                        SingleSymbolRow("Axis1_WeakLowerBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint1_MinEdit"))
                        SingleSymbolRow("Axis1_WeakUpperBound") = Convert.ToDouble(.Rows(rowIndex).Item("BreakPoint1_MaxEdit"))
                        SingleSymbolRow("Axis1_Unit") = Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_Unit"))
                        SingleSymbolRow("Axis1_Format") = Replace(Convert.ToString(.Rows(rowIndex).Item("BreakPoint1_Format")), "0", "#")
                        '
                        SingleSymbolRow("Axis2_FactoryName") = ""
                        ' A shared-axis row describes a single axis, so Axis2 is blank.
                        SingleSymbolRow("Axis2_ConversionName") = ""
                        SingleSymbolRow("Axis2_WeakLowerBound") = 0.0
                        SingleSymbolRow("Axis2_WeakUpperBound") = 0.0
                        SingleSymbolRow("Axis2_Unit") = ""
                        SingleSymbolRow("Axis2_Format") = ""
                        '
                        Dim EType As Integer = Convert.ToInt32(.Rows(rowIndex).Item("Type"))
                        SingleSymbolRow("SharedAxis") = True
                        ' A shared axis is itself an axis, so NoAxis is always False for these
                        ' rows regardless of Type.
                        SingleSymbolRow("NoAxis") = False
                        '
                        MySymbolsTable.Rows.Add(SingleSymbolRow)
                    Next
                End With
            End If
            '
            ' Add the new DataTable objects to the DataSet.
            '
            MyDesignDataSet.Tables.Add(MyScalingTable)
            ' Conversion is added before Symbol, so it comes first in the written file. WriteXml
            ' with WriteSchema puts the inline schema, including column types and defaults, ahead
            ' of the rows, so a reader can rebuild typed tables, and any existing file at FileName
            ' is replaced.
            MyDesignDataSet.Tables.Add(MySymbolsTable)
            '
            MyDesignDataSet.WriteXml(FileName, XmlWriteMode.WriteSchema)
        End If
    End Sub

End Class
End Namespace
