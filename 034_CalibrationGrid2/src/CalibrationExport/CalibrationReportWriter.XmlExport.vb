' Exports one calibration to an XML file by filling an in-memory DataSet and serializing it with
' an inline schema, then can link an XSL stylesheet, render HTML and offer to open it. First the
' empty tables are built and the Version and Calibration header rows are filled from
' ApplicationState.Calibrations(calibrationIndex), with the name taken from the first object of
' tipo 50. Group and object rows are then added in one of three modes: all matching objects under
' a single "*" group, a single group chosen by groupIndex, or every visible group in the order of
' the editor's tree. Each group first gets a quick match test through MatchesObjectFilter, then
' its objects are listed by BuildSortedList into VisibleGroups and appended by AppendObjectRow,
' with writeState and firstRow threaded through every call. The result is True only if the XML was
' written and, when the XSL step ran, that step also finished without an exception.
Imports LandaVik
Imports TalvaLor
Imports GallaNor
Imports IxneLor
Imports System.Xml
Imports DevComponents.AdvTree
Imports App.Data
Imports App.State
Imports App.Messages
Imports CalibrationGrid2
Imports CalibrationTreeView

Namespace CalibrationExport
Partial Module CalibrationReportWriter
    ''' <summary>
    ''' calibrationIndex selects both ApplicationState.Calibrations and
    ''' ApplicationState.CalibrationEditors. Object numbers in objectIndexes are 1-based, matching
    ''' the object loops below. allGroupsAsOne takes precedence over groupIndex, and a groupIndex
    ''' below 0 selects the tree-ordered walk over all groups. An xslFilePath that does not exist,
    ''' including the default "", skips the stylesheet and HTML step.
    ''' </summary>
    Public Function ExportCalibrationToXml(
                                ByVal calibrationIndex As Integer,
                                ByVal xmlFilePath As String,
                                Optional ByVal xslFilePath As String = "",
                                Optional ByVal filterOptionA As Boolean = True, Optional ByVal filterOptionB As Boolean = False,
            Optional ByVal filterOptionC As Boolean = False, Optional ByVal includeValues As Boolean = True, Optional ByVal includeSharedAxes As Boolean = True, Optional ByVal includeCurves As Boolean = True, Optional ByVal includeMaps As Boolean = True,
            Optional ByVal sortItems As Boolean = False, Optional ByVal nameFilters As String() = Nothing, Optional ByVal groupIndex As Integer = -1,
            Optional ByVal objectIndexes As List(Of Integer) = Nothing, Optional ByVal exportFlag As Boolean = False, Optional ByVal allGroupsAsOne As Boolean = False
            ) As Boolean

        ' Stays False unless the XML write completes; the XSL step below can reset it.
        Dim result As Boolean = False

        ' WriteXml uses the DataSetName as the root element and each table name as the element
        ' name of its rows, so renaming any table or column here changes the output that a
        ' stylesheet reads.
        Dim outputSet As New DataSet With {.DataSetName = "Output"}
        outputSet.Tables.Add("Version")
        Dim column As New DataColumn("Major", Type.GetType("System.Int32"))
        outputSet.Tables("Version").Columns.Add(column)
        column = New DataColumn("Minor", Type.GetType("System.Int32"))
        outputSet.Tables("Version").Columns.Add(column)
        column = New DataColumn("Build", Type.GetType("System.Int32"))
        outputSet.Tables("Version").Columns.Add(column)
        column = New DataColumn("Revision", Type.GetType("System.Int32"))
        outputSet.Tables("Version").Columns.Add(column)
        ' A one-element array fills only the first column, Major, and leaves the other three
        ' DBNull until they are set further down.
        outputSet.Tables("Version").Rows.Add(New Object() {1})

        outputSet.Tables.Add("Calibration")
        column = New DataColumn("Name", Type.GetType("System.String"))
        outputSet.Tables("Calibration").Columns.Add(column)
        column = New DataColumn("Date", Type.GetType("System.String"))
        outputSet.Tables("Calibration").Columns.Add(column)
        column = New DataColumn("Category", Type.GetType("System.Int32"))
        outputSet.Tables("Calibration").Columns.Add(column)
        column = New DataColumn("Notes", Type.GetType("System.String"))
        outputSet.Tables("Calibration").Columns.Add(column)
        ' The placeholder 1 lands in Name as the string "1" and is always overwritten, because
        ' both branches of the category test below assign Name.
        outputSet.Tables("Calibration").Rows.Add(New Object() {1})

        ' No DataRelation is declared, so a group and its object rows are linked only by equal ID
        ' and GroupID strings, both taken from the groupId passed to AppendObjectRow.
        outputSet.Tables.Add("Group")
        column = New DataColumn("ID", Type.GetType("System.String"))
        outputSet.Tables("Group").Columns.Add(column)
        column = New DataColumn("DisplayedName", Type.GetType("System.String"))
        outputSet.Tables("Group").Columns.Add(column)

        ' From here on this function adds no rows itself; outputSet is handed only to
        ' AppendObjectRow, so a column renamed here affects whatever that routine writes by name.
        outputSet.Tables.Add("CalibrationValues")
        column = New DataColumn("GroupID", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("FactoryName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("VarName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("ASAPName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Desc", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_MinEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_Value", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_BinValue", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_MaxEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_Unit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_Scaling", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_ItemSize", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Var_Signed", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Exportable", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)
        column = New DataColumn("Notes", Type.GetType("System.String"))
        outputSet.Tables("CalibrationValues").Columns.Add(column)

        ' Shared axes carry one breakpoint block without a FactoryName, curves carry one block
        ' with a FactoryName, and maps carry two.
        outputSet.Tables.Add("CalibrationSharedAxes")
        column = New DataColumn("ArrayIndex", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("GroupID", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("FactoryName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("VarName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("ASAPName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("Desc", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("Var_ItemSize", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("Var_Signed", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Label", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Count", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("BreakPoint1_MinEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("BreakPoint1_MaxEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Unit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("Exportable", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)
        column = New DataColumn("Notes", Type.GetType("System.String"))
        outputSet.Tables("CalibrationSharedAxes").Columns.Add(column)

        outputSet.Tables.Add("CalibrationCurves")
        column = New DataColumn("ArrayIndex", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("GroupID", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("FactoryName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("VarName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("ASAPName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Desc", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Var_MinEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Var_MaxEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Var_Unit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Var_ItemSize", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Var_Signed", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("BreakPoint1_FactoryName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Label", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Count", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("BreakPoint1_MinEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("BreakPoint1_MaxEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Unit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Exportable", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)
        column = New DataColumn("Notes", Type.GetType("System.String"))
        outputSet.Tables("CalibrationCurves").Columns.Add(column)

        outputSet.Tables.Add("CalibrationMaps")
        column = New DataColumn("ArrayIndex", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("GroupID", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("FactoryName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("VarName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("ASAPName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Desc", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Var_MinEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Var_MaxEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Var_Unit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Var_ItemSize", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Var_Signed", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint1_FactoryName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Label", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Count", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint1_MinEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint1_MaxEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint1_Unit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint2_FactoryName", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint2_Label", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint2_Count", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint2_MinEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint2_MaxEdit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("BreakPoint2_Unit", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Exportable", Type.GetType("System.Boolean"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)
        column = New DataColumn("Notes", Type.GetType("System.String"))
        outputSet.Tables("CalibrationMaps").Columns.Add(column)

        ' The top-row and data-row tables have identical columns; ArrayIndex is the same column
        ' name that the axis, curve and map tables carry.
        outputSet.Tables.Add("CalibrationArrayTopRow")
        column = New DataColumn("Index", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationArrayTopRow").Columns.Add(column)
        column = New DataColumn("ArrayIndex", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationArrayTopRow").Columns.Add(column)
        column = New DataColumn("RowHeader", Type.GetType("System.String"))
        outputSet.Tables("CalibrationArrayTopRow").Columns.Add(column)
        column = New DataColumn("Values", Type.GetType("System.String"))
        outputSet.Tables("CalibrationArrayTopRow").Columns.Add(column)
        column = New DataColumn("BinValues", Type.GetType("System.String"))
        outputSet.Tables("CalibrationArrayTopRow").Columns.Add(column)

        outputSet.Tables.Add("CalibrationArrayDataRow")
        column = New DataColumn("Index", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationArrayDataRow").Columns.Add(column)
        column = New DataColumn("ArrayIndex", Type.GetType("System.Int32"))
        outputSet.Tables("CalibrationArrayDataRow").Columns.Add(column)
        column = New DataColumn("RowHeader", Type.GetType("System.String"))
        outputSet.Tables("CalibrationArrayDataRow").Columns.Add(column)
        column = New DataColumn("Values", Type.GetType("System.String"))
        outputSet.Tables("CalibrationArrayDataRow").Columns.Add(column)
        column = New DataColumn("BinValues", Type.GetType("System.String"))
        outputSet.Tables("CalibrationArrayDataRow").Columns.Add(column)

        ' The exported format version is always 1.0.0.0.
        outputSet.Tables("Version").Rows(0)("Major") = 1
        outputSet.Tables("Version").Rows(0)("Minor") = 0
        outputSet.Tables("Version").Rows(0)("Build") = 0
        outputSet.Tables("Version").Rows(0)("Revision") = 0

        ' The default gives three Nothing entries, indexes 0 to 2, so later code never receives a
        ' null array.
        If nameFilters Is Nothing Then ReDim nameFilters(2)
        Dim tableFilePath As String = ""
        Dim tableName As String = ""
        Dim fileFolder As String = ""
        Dim fileExtension As String = ""
        Dim nameLength As Integer
        Dim nameBuffer() As Int16
        Dim hasMatchingObjects As Boolean
        Dim writeState As Boolean = False
        Dim groupNumber As Integer
        ' With TabelType 0, tableName becomes the bare file name of file_tabella without folder or
        ' extension; otherwise it is NomeInCalibrazione.
        If ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.TabelType = 0 Then
            Dim fileName As String = ""

            Split_FileName_Into_Parts(ApplicationState.Calibrations(calibrationIndex).file_tabella, fileFolder, fileName, fileExtension)

            tableFilePath = ApplicationState.Calibrations(calibrationIndex).file_tabella
            Split_FileName_Into_Parts(tableFilePath, fileFolder, fileName, fileExtension)
            tableName = fileName
        Else
            tableName = ApplicationState.Calibrations(calibrationIndex).NomeInCalibrazione
        End If

        Dim calibrationName As String = ""
        Dim calibrationDate As String = ""
        Dim calibrationTime As String = ""

        ' firstRow is shared by the name read below and every AppendObjectRow call, so its value
        ' carries from one call to the next.
        Dim firstRow As Boolean = True
        Dim nameObjectFound As Boolean = False
        ' Objects are numbered from 1; with num_oggetti 0 the loop body never runs and
        ' nameObjectFound stays False.
        For objectNumber As Integer = 1 To ApplicationState.Calibrations(calibrationIndex).num_oggetti
            ' Only the first object of tipo 50 is read, because of the Exit For below.
            If CType(ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectNumber), OggettoDescrittoreClass).tipo = 50 Then
                nameObjectFound = True

                ' A negative QByte leaves nameLength at its previous value, which is 0 here, so
                ' ReDim gets -1 and makes an empty buffer that decodes to "".
                If Not CType(ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectNumber), OggettoDescrittoreClass).lunghezza_in_bytes.QByte < 0 Then
                    nameLength = CType(ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectNumber), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
                End If
                ReDim nameBuffer(nameLength - 1)

                ' The buffer is sized to exactly nameLength elements and is passed together with
                ' the device name and the start address of the selected table.
                CalibrationGridModule.ReadObjectValues(calibrationIndex, ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectNumber), nameBuffer, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(calibrationIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), nameLength, firstRow, ApplicationState.Calibrations(calibrationIndex).Calibration_0based_Array)

                ' Each Int16 holds one byte, so {65, 66} decodes to "AB"; any element outside 0 to
                ' 255 makes CByte throw OverflowException, and this line is outside any Try.
                Dim NameString As String = System.Text.Encoding.UTF8.GetString(nameBuffer.Select(Function(b As Int16) CByte(b)).ToArray())

                Dim Nome As String = NameString

                ' calibrationName, calibrationDate and calibrationTime are passed here and are
                ' later used for the Name and Date columns; if no tipo 50 object exists they keep
                ' their "" values.
                IsolaPartiNomeTabella(Nome, calibrationName, calibrationDate, calibrationTime)

                Exit For
            End If
        Next

        Dim deviceKey As String = ApplicationState.Calibrations(calibrationIndex).Device_della_calibrazione_DeviceKey
        ' The device index is resolved from the full-path device name and then used to read the
        ' device description.
        Dim deviceIndex As Integer = StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ApplicationState.Calibrations(calibrationIndex).Device_della_calibrazione_fullPathDeviceName)
        Dim deviceDescription As String = ApplicationState.Calibrations(calibrationIndex).CalibJalvaNoObj.GetDevice_Description(deviceIndex)
        ' With no name object the current moment is used: "H:mm" gives 9:05 for five past nine
        ' with no leading zero, and the "/" in the date format is replaced by the culture's date
        ' separator.
        If nameObjectFound = False Then
            calibrationDate = Format(Now, "dd/MMM/yyyy")
            calibrationTime = Format(Now, "H:mm")
        End If

        ' For the LEARN category the real name is replaced by a fixed marker, while the date is
        ' written in both cases.
        If Not ApplicationState.Calibrations(calibrationIndex).Requested_Calibration_Category = LorneNex.SoftwareCategory.LEARN Then
            ' Every free-text value passes through PULISCI_STRINGA_PER_XML before it is stored in
            ' the DataSet.
            outputSet.Tables("Calibration").Rows(0)("Name") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(calibrationName)
            outputSet.Tables("Calibration").Rows(0)("Date") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(calibrationDate & " " & calibrationTime)
        Else
            outputSet.Tables("Calibration").Rows(0)("Name") = "- learn -"
            outputSet.Tables("Calibration").Rows(0)("Date") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(calibrationDate & " " & calibrationTime)
        End If
        outputSet.Tables("Calibration").Rows(0)("Category") = ApplicationState.Calibrations(calibrationIndex).Requested_Calibration_Category

        Dim notesText As String = ""
        ' The notes are stored as RTF and converted to plain text by a RichTextBox. An invalid RTF
        ' string makes the Rtf setter throw, and since this line is outside the Try below, the
        ' exception leaves the function.
        Using rec As New RichTextBox
            rec.Rtf = ApplicationState.Calibrations(calibrationIndex).Notes
            notesText = rec.Text
        End Using
        outputSet.Tables("Calibration").Rows(0)("Notes") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(notesText)

        ' In this mode a single group with ID and name "*" holds all objects, so groupIndex,
        ' objectIndexes and sortItems are not consulted.
        If allGroupsAsOne = True Then
            ' Reset before the search, since the loop relies on MatchesObjectFilter setting this
            ' flag and stops at the first True.
            hasMatchingObjects = False
            For objectNumber As Integer = 1 To ApplicationState.Calibrations(calibrationIndex).num_oggetti
                MatchesObjectFilter(calibrationIndex, objectNumber, nameFilters,
                                           filterOptionA, filterOptionB, filterOptionC, includeValues, includeSharedAxes, includeCurves, includeMaps, hasMatchingObjects)
                If hasMatchingObjects = True Then Exit For
            Next
            ' If no object passes the filter, not even the "*" Group row is written, and the file
            ' holds only the header tables.
            If hasMatchingObjects = True Then
                groupNumber = 0
                Dim groupId As String = "*"
                Dim groupDisplayName As String = "*"

                ' Adding a placeholder row and then addressing Rows(Count - 1) fills the row that
                ' was just appended.
                outputSet.Tables("Group").Rows.Add(New Object() {1})
                outputSet.Tables("Group").Rows(outputSet.Tables("Group").Rows.Count - 1)("ID") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(groupId)
                outputSet.Tables("Group").Rows(outputSet.Tables("Group").Rows.Count - 1)("DisplayedName") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(groupDisplayName)

                ' The match test above used the caller's include flags, but here all four kinds
                ' are passed as True, and every object number from 1 to num_oggetti is handed to
                ' AppendObjectRow.
                For objectNumber As Integer = 1 To ApplicationState.Calibrations(calibrationIndex).num_oggetti
                    AppendObjectRow(outputSet, calibrationIndex,
                                                                                            objectNumber,
                                                                                            groupId, nameFilters, filterOptionA, filterOptionB, filterOptionC, True,
                                                                                            True, True, True, writeState, firstRow,
                                                                                            exportFlag
                                                                                            )
                Next
            End If
        Else
            ' Single-group mode: groupIndex indexes GRUPPI_ARRAY directly.
            If groupIndex >= 0 Then
                Dim groupState As New ExportState
                groupNumber = groupIndex
                ' An invisible group produces nothing at all, neither a Group row nor object rows.
                If ApplicationState.Calibrations(calibrationIndex).GRUPPI_ARRAY(groupNumber).GroupISVisible Then
                    hasMatchingObjects = False
                    For objectNumber As Integer = 1 To ApplicationState.Calibrations(calibrationIndex).num_oggetti
                        ' Only objects whose groupNList contains this group take part in the match
                        ' test.
                        If Not ApplicationState.Calibrations(calibrationIndex).GroupArrayINTContiene(CType(ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectNumber), OggettoDescrittoreClass).groupNList, calibrationIndex, groupNumber) Then
                            Continue For

                        End If
                        Dim isSelected As Boolean = True


                        ' When objectIndexes is given, only the listed object numbers can make the
                        ' group match.
                        If Not objectIndexes Is Nothing Then
                            isSelected = objectIndexes.Contains(objectNumber)
                        End If
                        If isSelected Then
                            MatchesObjectFilter(calibrationIndex, objectNumber, nameFilters,
                                               filterOptionA, filterOptionB, filterOptionC, includeValues, includeSharedAxes, includeCurves, includeMaps, hasMatchingObjects)
                            If hasMatchingObjects = True Then Exit For
                        End If
                    Next
                    If hasMatchingObjects = True Then

                        Dim groupId As String = ApplicationState.Calibrations(calibrationIndex).GRUPPI_ARRAY(groupNumber).ID_Db
                        ' Display names are indexed by LanguageIndex + 1, so language 0 reads
                        ' nome(1).
                        Dim groupDisplayName As String = ApplicationState.Calibrations(calibrationIndex).GRUPPI_ARRAY(groupNumber).nome(ApplicationState.LanguageIndex + 1)
                        outputSet.Tables("Group").Rows.Add(New Object() {1})
                        outputSet.Tables("Group").Rows(outputSet.Tables("Group").Rows.Count - 1)("ID") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(groupId)
                        outputSet.Tables("Group").Rows(outputSet.Tables("Group").Rows.Count - 1)("DisplayedName") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(groupDisplayName)

                        Dim itemCount As Integer = 0

                        ' BuildSortedList fills VisibleGroups and itemCount, which the loop below
                        ' reads, so this call must come first.
                        BuildSortedList(calibrationIndex, groupNumber, objectIndexes, filterOptionA, filterOptionB, filterOptionC, includeValues, includeSharedAxes, includeCurves, includeMaps, sortItems, itemCount)

                        Dim lastItem As Integer = itemCount - 1
                        ' With itemCount 0, lastItem is -1 and no object rows are written, even
                        ' though the Group row already exists.
                        For itemNumber As Integer = 0 To lastItem
                            Dim objectNumber As Integer = VisibleGroups(itemNumber).ObjectIndex
                            AppendObjectRow(outputSet, calibrationIndex,
                                                                                                    objectNumber,
                                                                                                    groupId, nameFilters, filterOptionA, filterOptionB, filterOptionC, includeValues, includeSharedAxes, includeCurves, includeMaps, writeState, firstRow,
                                                                                                    exportFlag
                                                                                                    )
                        Next

                    End If
                End If
            Else
                ' Walks all groups in the order they appear under the first root node of the
                ' editor's tree.
                Dim groupNodes As New List(Of Node)
                ' An empty tree collects no nodes, so no Group rows are written at all.
                If ApplicationState.CalibrationEditors(calibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                    CalibrationGridModule.CollectTreeNodes(ApplicationState.CalibrationEditors(calibrationIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0), groupNodes)
                End If
                Dim totalWritten As Integer = 0
                Dim writtenObjects As New List(Of Integer)
                Dim lastNode As Integer = groupNodes.Count - 1
                For nodeNumber As Integer = 0 To lastNode
                    ' Every collected node must carry a NodeTag in DataKey, because its GroupIndex
                    ' is read without a type check.
                    Dim tag As CalibrationTreeBuilder.NodeTag = CType(groupNodes(nodeNumber).DataKey, CalibrationTreeBuilder.NodeTag)
                    groupNumber = tag.GroupIndex


                    If ApplicationState.Calibrations(calibrationIndex).GRUPPI_ARRAY(groupNumber).GroupISVisible Then
                        hasMatchingObjects = False
                        For objectNumber As Integer = 1 To ApplicationState.Calibrations(calibrationIndex).num_oggetti
                            If Not ApplicationState.Calibrations(calibrationIndex).GroupArrayINTContiene(CType(ApplicationState.Calibrations(calibrationIndex).OGGETTI_ARRAY(objectNumber), OggettoDescrittoreClass).groupNList, calibrationIndex, groupNumber) Then
                                Continue For

                            End If
                            Dim isSelected As Boolean = True


                            If Not objectIndexes Is Nothing Then
                                isSelected = objectIndexes.Contains(objectNumber)
                            End If
                            If isSelected Then
                                MatchesObjectFilter(calibrationIndex, objectNumber, nameFilters,
                                                   filterOptionA, filterOptionB, filterOptionC, includeValues, includeSharedAxes, includeCurves, includeMaps, hasMatchingObjects)
                                If hasMatchingObjects = True Then Exit For
                            End If
                        Next
                        ' The match test ignores writtenObjects, so a group whose objects were all
                        ' written under an earlier group still gets its Group row, with no object
                        ' rows under it.
                        If hasMatchingObjects = True Then

                            Dim groupId As String = ApplicationState.Calibrations(calibrationIndex).GRUPPI_ARRAY(groupNumber).ID_Db
                            Dim groupDisplayName As String = ApplicationState.Calibrations(calibrationIndex).GRUPPI_ARRAY(groupNumber).nome(ApplicationState.LanguageIndex + 1)
                            outputSet.Tables("Group").Rows.Add(New Object() {1})
                            outputSet.Tables("Group").Rows(outputSet.Tables("Group").Rows.Count - 1)("ID") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(groupId)
                            outputSet.Tables("Group").Rows(outputSet.Tables("Group").Rows.Count - 1)("DisplayedName") = LandaVik.StringModule.PULISCI_STRINGA_PER_XML(groupDisplayName)

                            Dim itemCount As Integer = 0

                            BuildSortedList(calibrationIndex, groupNumber, objectIndexes, filterOptionA, filterOptionB, filterOptionC, includeValues, includeSharedAxes, includeCurves, includeMaps, sortItems, itemCount)

                            Dim groupWritten As Integer = 0
                            Dim lastItem As Integer = itemCount - 1
                            For itemNumber As Integer = 0 To lastItem
                                Dim objectNumber As Integer = VisibleGroups(itemNumber).ObjectIndex
                                ' An object in several groups is written once, under the first
                                ' group in tree order. If object 7 belongs to groups A and then B,
                                ' its row goes under A and B skips it.
                                If Not writtenObjects.Contains(objectNumber) Then
                                    AppendObjectRow(outputSet, calibrationIndex,
                                                                                                            objectNumber,
                                                                                                            groupId, nameFilters, filterOptionA, filterOptionB, filterOptionC, includeValues, includeSharedAxes, includeCurves, includeMaps, writeState, firstRow,
                                                                                                            exportFlag
                                                                                                            )
                                    writtenObjects.Add(objectNumber)
                                    groupWritten = groupWritten + 1
                                End If
                            Next

                            ' groupWritten counts this group's appended rows and is added to the
                            ' running total.
                            totalWritten = totalWritten + groupWritten

                        End If
                    End If
                Next
            End If
        End If

        Try
            ' With Indented formatting, the declaration written next stays alone on the first line
            ' of the file, which the stylesheet step relies on.
            Using writer As New XmlTextWriter(xmlFilePath, System.Text.Encoding.UTF8) With {.Formatting = Formatting.Indented}
                ' True adds standalone="yes" to the XML declaration.
                writer.WriteStartDocument(True)
                ' WriteSchema puts an inline XSD before the data, so column types such as Int32
                ' and Boolean are kept when the file is read back.
                outputSet.WriteXml(writer, XmlWriteMode.WriteSchema)
                writer.Flush()
                writer.Close()
            End Using
            result = True
        Catch
            result = False
        End Try

        ' File.Exists returns False for an empty or missing path, so the default xslFilePath skips
        ' this whole block.
        If result = True And System.IO.File.Exists(xmlFilePath) And System.IO.File.Exists(xslFilePath) Then
            Try
                Dim stylesheetLine As String = "<?xml-stylesheet type=" & Virgolette() & "text/xsl" & Virgolette() & " href=" & Virgolette() & xslFilePath & Virgolette() & "?>"
                Dim xmlLines() As String = System.IO.File.ReadAllLines(xmlFilePath)
                ' The processing instruction is appended to the declaration line, for example
                ' <?xml ... standalone="yes"?><?xml-stylesheet type="text/xsl"
                ' href="report.xsl"?>, so it comes before the root element; the href is
                ' xslFilePath exactly as passed.
                xmlLines(0) = xmlLines(0) & stylesheetLine
                ' Rewriting with WriteAllLines saves the file as UTF-8 without the byte order mark
                ' that XmlTextWriter wrote, and ends each line with the platform newline.
                System.IO.File.WriteAllLines(xmlFilePath, xmlLines)
                ' GetTempFileName creates an empty file, which is deleted at once; only its unique
                ' name is kept, with ".HTML" added so that the shell opens the result as a web
                ' page.
                Dim tempFilePath As String = System.IO.Path.GetTempFileName
                System.IO.File.Delete(tempFilePath)
                Dim htmlFilePath As String = tempFilePath & ".HTML"


                TransfromXMLAndXSLTInHTML(xmlFilePath, xslFilePath, htmlFilePath)
                Dim emptyArguments() As String = {}


                ' Message 79 comes from the resource tables in the current language;
                ' DefaultButton2 makes No the default answer.
                Dim answer As MsgBoxResult = GeneralUtilities.ShowMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 79, emptyArguments)

                If answer = MsgBoxResult.Yes Then
                    ' The main form is disabled only while the viewer is being launched;
                    ' Process.Start returns without waiting for the viewer to close.
                    My.Forms.MainForm.Enabled = False
                    Try
                        Process.Start(htmlFilePath)
                    Catch ex As Exception
                        ' A launch failure is only logged and does not change the result.
                        SuperDebugPrint(ex.Message)
                    End Try
                    My.Forms.MainForm.Enabled = True
                End If

                result = True

            Catch
                result = False
            End Try


        End If

        ' Whatever path was taken, the main form ends enabled, even if it was already disabled
        ' when this function was called.
        If My.Forms.MainForm.Enabled = False Then My.Forms.MainForm.Enabled = True

        Return result

    End Function
End Module
End Namespace
