' Builds the plain-text calibration report into the module-level Headers array, one array entry
' per output line. PrintTextReport reads every option from PrinterSetupForm and writes the device
' heading and the calibration name/date heading. It then walks the objects in one of three ways:
' one selected group, all objects in index order, or groups in the order of the calibration
' editor's tree. For each group, MatchesObjectFilter is called first as a probe, so the group
' banner is written only when at least one member would print. BuildSortedList then fills
' VisibleGroups, and AppendObjectLine writes one line per listed object. CollectSharedAxisIndexes
' separately gathers the shared breakpoint-axis indexes of curve and map objects.
Imports ECTBaseClassLibrary.cSistema_Parametri
Imports LandaVik.FileModule
Imports LandaVik.LorneNex
Imports ECTBaseClassLibrary.CurveModule
Imports ECTBaseClassLibrary.DB_FUNCTIONS
Imports GallaNor
Imports GallaNor.mODULEforSCANNING
Imports LandaVik.GlobalConstants
Imports ECTBaseClassLibrary.GLOB_VARS
Imports ECTDbClassLibrary
Imports App.State


Namespace CalibrationExport
Partial Module CalibrationReportWriter

#Region "   API   "


#Region "   Variables"

#End Region

#Region "   Subs"

#Region "   Printing Of Text Report"

    ''' <summary>
    ''' This needs calibration XML file to place heading information about Device that originated the Calibration File
    ''' This is the complicated one.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PrintTextReport(ByVal cIndex As Integer, ByRef SomethingPrinted As Boolean)


        Dim CalibName As String
        Dim device_name As String
        Dim i, gindex As Integer
        Dim extracted_separator As String
        ' Holds up to three filter substrings (indexes 0 to 2); an empty entry is ignored by
        ' MatchesObjectFilter.
        Dim letters(2) As String 'deve resistere nel tempo
        Dim rem_remarks As String = ""
        ' Sized later to the byte length of the type-50 object; each element carries one byte
        ' value.
        Dim bytebuffer() As Short
        Dim length_in_byte As Integer

        Dim CharPosition As Integer
        Dim device_description_result As String = ""

        Dim CalibNameIsInParts As Boolean
        Dim CalibrationDATEstring_PART1 As String
        Dim CalibrationDATEstring_PART2 As String

        Dim CalibNameINCAL As String
        Dim CalibFileName As String

        Dim DeviceIndex As Integer

        Dim similar As Boolean
        Dim PrintTheseObjects As Boolean

        'EXTRACTION OF CONFIGURATION FROM THE COMBOS AND CHECKS

        Dim PrintId_Description As Boolean
        Dim PrintId_DisplayID As Boolean
        Dim PrintID_FactoryName As Boolean

        Dim PrintLocalLimits As Boolean
        Dim PrintValuesArray As Boolean
        Dim PrintCurves As Boolean
        Dim Printmaps As Boolean

        Dim SortBy_VariableOrSequentialOrder As Boolean

        ' Resetting Headers and SomethingPrinted here means each call builds a fresh report rather
        ' than appending to an earlier one; SomethingPrinted is then handed on to AppendObjectLine
        ' by reference.
        ReDim Headers(0)
        SomethingPrinted = False

        ' Passed both to ReadObjectValues and to AppendObjectLine; it starts True and nothing in
        ' this method changes it.
        Dim DefaultLineSeparator As Boolean = True


        Dim Length_SelectionString As Integer
        Dim Number_of_Items_In_Preview_List As Integer
        ' Index of the last written report line; every line below is placed by calling GrowLines
        ' with this index and then assigning Headers at that index.
        Dim Preview_Line_Index As Integer

        PrintId_Description = My.Forms.PrinterSetupForm.id_description.Checked
        PrintId_DisplayID = My.Forms.PrinterSetupForm.id_displayid.Checked
        PrintID_FactoryName = My.Forms.PrinterSetupForm.id_factoryname.Checked

        PrintLocalLimits = (My.Forms.PrinterSetupForm.Export_Limits.CheckState = CheckState.Checked)
        PrintValuesArray = (My.Forms.PrinterSetupForm.Export_Values.CheckState = CheckState.Checked)
        PrintCurves = (My.Forms.PrinterSetupForm.Export_Curves.CheckState = CheckState.Checked)
        Printmaps = (My.Forms.PrinterSetupForm.Export_Maps.CheckState = CheckState.Checked)

        SortBy_VariableOrSequentialOrder = (My.Forms.PrinterSetupForm.DataAreSortedByVariable.CheckState = CheckState.Checked)

        ' The separator always ends with one space; input longer than three characters is cut.
        ' Example: "-----" becomes "----- " (6 chars), which exceeds 4, so it becomes "----" plus
        ' a space.
        extracted_separator = Trim(My.Forms.PrinterSetupForm.separatore.Text) & " "
        If Len(extracted_separator) > 4 Then 'MASSIMO 4 caratteri
            extracted_separator = Left(extracted_separator, 4) & " "
        End If

        ' Trimmed and upper-cased so MatchesObjectFilter can match them case-insensitively against
        ' the upper-cased identifier text.
        letters(0) = UCase(Trim(My.Forms.PrinterSetupForm._lettere_incluse_0.Text))
        letters(1) = UCase(Trim(My.Forms.PrinterSetupForm._lettere_incluse_1.Text))
        letters(2) = UCase(Trim(My.Forms.PrinterSetupForm._lettere_incluse_2.Text))

        ' The object line budget is 12 characters shorter than a full report line, e.g.
        ' MaxLineLength 80 gives 68; the CShort conversion requires the result to fit in a Short.
        Length_SelectionString = CShort(MaxLineLength - 12)

        CalibName = ""
        ' TabelType 0 takes the name from the table file: the bare file name without folder or
        ' extension. Any other type uses the name stored inside the calibration.
        If ApplicationState.Calibrations(cIndex).BasicCalibrationInfo.TabelType = 0 Then
            Dim path As String = ""
            Dim file As String = ""
            Dim ext As String = ""

            Call LandaVik.FileModule.Split_FileName_Into_Parts(ApplicationState.Calibrations(cIndex).file_tabella, path, file, ext)
            CalibFileName = ApplicationState.Calibrations(cIndex).file_tabella
            ' Only the file part of the split is kept; path and ext are discarded.
            Call LandaVik.FileModule.Split_FileName_Into_Parts(CalibFileName, path, file, ext)
            CalibName = file
        Else
            'Da File XML
            CalibName = ApplicationState.Calibrations(cIndex).NomeInCalibrazione
        End If

        'INIZIALIZZO VALORI
        Dim Modificationlist As String = ""

        CalibNameINCAL = ""
        CalibrationDATEstring_PART1 = "" 'DATE
        CalibrationDATEstring_PART2 = "" 'TIME
        ' Defaults used when no type-50 object exists: the name found above and a 32-byte read
        ' length.
        CalibNameINCAL = CalibName
        length_in_byte = 32 'Default value
        CalibNameIsInParts = False

        ' Objects are 1-based; the loop looks for the first object of type 50, whose raw bytes
        ' carry the calibration name together with its date and time.
        For i = 1 To ApplicationState.Calibrations(cIndex).num_oggetti
            If ApplicationState.Calibrations(cIndex).OGGETTI_ARRAY(i).tipo = 50 Then 'GIA CARICATA NELLE STRUTTURE
                'ESTRAZIONE DATA

                CalibNameIsInParts = True
                ' A negative declared length keeps the default of 32 bytes.
                If ApplicationState.Calibrations(cIndex).OGGETTI_ARRAY(i).lunghezza_in_bytes.QByte >= 0 Then
                    length_in_byte = ApplicationState.Calibrations(cIndex).OGGETTI_ARRAY(i).lunghezza_in_bytes.QByte
                End If
                ' ReDim with length-1 gives exactly length_in_byte elements, e.g. 32 gives indexes
                ' 0 to 31.
                ReDim bytebuffer(length_in_byte - 1)
                Call CalibrationGrid2.CalibrationGridModule.ReadObjectValues(cIndex, _
                                              ApplicationState.Calibrations(cIndex).OGGETTI_ARRAY(i), _
                                              bytebuffer, _
                                              ApplicationState.Calibrations(cIndex).BasicCalibrationInfo.Devicename, _
                                              ApplicationState.Calibrations(cIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), _
                                              length_in_byte, _
                                              DefaultLineSeparator, ApplicationState.Calibrations(cIndex).Calibration_0based_Array)

                ' Each Short is narrowed with CByte and the bytes are decoded as UTF-8; CByte
                ' raises an overflow error for any element outside 0 to 255.
                Modificationlist = System.Text.Encoding.UTF8.GetString(bytebuffer.Select(Function(c) CByte(c)).ToArray())

                ' Modificationlist is handed over together with the name, date and time variables
                ' that the calibration heading below prints.
                Call TalvaLor.CalibrationModule.IsolaPartiNomeTabella(Modificationlist, CalibNameINCAL, CalibrationDATEstring_PART1, CalibrationDATEstring_PART2)

                ' Only the first type-50 object is used; CalibNameIsInParts stays True so the
                ' current-time fallback below is skipped.
                Exit For
            End If
        Next

        ' PER IL DEVICE
        '---------------------
        '  DEVICE NAME
        '  DEVICE DESCRIPTION
        device_name = ApplicationState.Calibrations(cIndex).Device_della_calibrazione_DeviceKey
        ' The first heading line shows the device key. The description line then resolves the
        ' device's index from its full path name and reads the description at that index.
        Call GrowLines(Preview_Line_Index, Headers)
        Headers(Preview_Line_Index) = "DEVICE NAME : " & device_name
        DeviceIndex = App.Data.StartupModule.DeviceXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(ApplicationState.Calibrations(cIndex).Device_della_calibrazione_fullPathDeviceName)
        ' device_name is reused as a scratch string for each heading value from here on.
        device_name = ApplicationState.Calibrations(cIndex).CalibJalvaNoObj.GetDevice_Description(DeviceIndex)


        Call GrowLines(Preview_Line_Index, Headers)
        Headers(Preview_Line_Index) = "DEVICE DESCRIPTION : " & device_name
        Call GrowLines(Preview_Line_Index, Headers)
        Headers(Preview_Line_Index) = " "

        ' Without a type-50 object, the current date and time stand in, formatted as "dd/MMM/yyyy"
        ' and as a 24-hour "H:mm" without a leading zero on the hour.
        If Not CalibNameIsInParts Then
            CalibrationDATEstring_PART1 = Format(Now, "dd/MMM/yyyy")
            CalibrationDATEstring_PART2 = Format(Now, "H:mm")
        End If

        ' Category 2 omits the starred calibration name and date block entirely; every other
        ' category prints it.
        If ApplicationState.Calibrations(cIndex).Requested_Calibration_Category <> 2 Then

            Call GrowLines(Preview_Line_Index, Headers)
            Headers(Preview_Line_Index) = New String("*"c, MaxLineLength)

            device_name = ""
            device_name = CalibNameINCAL
            Call GrowLines(Preview_Line_Index, Headers)
            Headers(Preview_Line_Index) = "CALIBRATION NAME : " & device_name

            device_name = CalibrationDATEstring_PART1 & " " & CalibrationDATEstring_PART2
            Call GrowLines(Preview_Line_Index, Headers)
            Headers(Preview_Line_Index) = "CALIBRATION DATE : " & device_name
            Call GrowLines(Preview_Line_Index, Headers)
            Headers(Preview_Line_Index) = New String("*"c, MaxLineLength)
            Call GrowLines(Preview_Line_Index, Headers)
            Headers(Preview_Line_Index) = " "
        End If

        ' Any index above 0 restricts the report to one group, whose index comes from the ItemData
        ' of the chosen entry. Index 0, or no selection, takes the all-objects branch.
        If My.Forms.PrinterSetupForm.gruppi.SelectedIndex > 0 Then


            'Estrae un gruppo soltanto


            'lista il contenuto del singolo gruppo finale

            'scrittura iniziale di GRUPPO SELEZIONATO

            gindex = CType(My.Forms.PrinterSetupForm.gruppi.Items(My.Forms.PrinterSetupForm.gruppi.SelectedIndex), ExportState).ItemData

            ' A group that is not visible produces no output at all, not even its banner.
            If ApplicationState.Calibrations(cIndex).GRUPPI_ARRAY(gindex).GroupISVisible Then

                'tutti gli oggetti del grupppo sono analizzati e visualizzati nei casi da Visualizzare 

                similar = False
                ' Probe pass: MatchesObjectFilter can only set similar to True, so it is cleared
                ' before the loop and the loop stops at the first member that would print.
                For i = 1 To ApplicationState.Calibrations(cIndex).num_oggetti

                    ' Membership test: an object belongs to the group when its group list contains
                    ' gindex.
                    If ApplicationState.Calibrations(cIndex).GroupArrayINTContiene(ApplicationState.Calibrations(cIndex).OGGETTI_ARRAY(i).groupNList, cIndex, gindex) Then
                        Call MatchesObjectFilter(cIndex, i, letters, PrintId_Description, PrintId_DisplayID, PrintID_FactoryName, PrintLocalLimits, PrintValuesArray, PrintCurves, Printmaps, similar)

                        If similar Then
                            Exit For
                        End If

                        'END OF THE GROUP RECOGNITION
                    End If
                Next

                'qui prima della linea di comando a questo punto, non ne trova allora non procede, altrimenti abbiamo una linea separatrice sicuramente di troppo


                If similar Then
                    ' Banner layout is a blank line, a star rule, the group name, another star
                    ' rule and a blank line.
                    Call GrowLines(Preview_Line_Index, Headers)
                    Headers(Preview_Line_Index) = " "
                    Call GrowLines(Preview_Line_Index, Headers)
                    Headers(Preview_Line_Index) = New String("*"c, MaxLineLength)
                    Call GrowLines(Preview_Line_Index, Headers)
                    ' The group name is taken in the current language; names are indexed from
                    ' LanguageIndex + 1.
                    Headers(Preview_Line_Index) = ApplicationState.Calibrations(cIndex).GRUPPI_ARRAY(gindex).nome(ApplicationState.LanguageIndex + 1)
                    Call GrowLines(Preview_Line_Index, Headers)
                    Headers(Preview_Line_Index) = New String("*"c, MaxLineLength)
                    Call GrowLines(Preview_Line_Index, Headers)
                    Headers(Preview_Line_Index) = " "

                    ' The count is reset before BuildSortedList, which receives the same print
                    ' flags and sort option and supplies both the count and the VisibleGroups
                    ' entries read below.
                    Number_of_Items_In_Preview_List = 0
                    BuildSortedList(cIndex, gindex, Nothing, _
                                                PrintId_Description, PrintId_DisplayID, PrintID_FactoryName, PrintLocalLimits, PrintValuesArray, PrintCurves, Printmaps, SortBy_VariableOrSequentialOrder, _
                                                Number_of_Items_In_Preview_List)
                    For CharPosition = 0 To Number_of_Items_In_Preview_List - 1
                        ' CharPosition is reused as the list position; VisibleGroups maps each
                        ' sorted position back to an object index.
                        i = VisibleGroups(CharPosition).ObjectIndex
                        ' Writes the object's report line using the same filter letters, flags,
                        ' separator and line budget; the heading scratch variables are passed
                        ' along as well.
                        Call AppendObjectLine(cIndex, i, letters, PrintId_Description, PrintId_DisplayID, PrintID_FactoryName, PrintLocalLimits, PrintValuesArray, PrintCurves, Printmaps, _
                    PrintTheseObjects, device_name, device_description_result, rem_remarks, Preview_Line_Index, Length_SelectionString, extracted_separator, SomethingPrinted, _
                                                 DefaultLineSeparator)
                    Next



                End If
            End If

        Else

            ' Without group sorting, every object from 1 to num_oggetti goes straight to
            ' AppendObjectLine in index order, with no group banners and no probe.
            If My.Forms.PrinterSetupForm.DataAreSortedByGroup.CheckState = CheckState.Unchecked Then
                For i = 1 To ApplicationState.Calibrations(cIndex).num_oggetti
                    Call AppendObjectLine(cIndex, i, letters, PrintId_Description, PrintId_DisplayID, PrintID_FactoryName, PrintLocalLimits, PrintValuesArray, PrintCurves, Printmaps, _
                    PrintTheseObjects, device_name, device_description_result, rem_remarks, Preview_Line_Index, Length_SelectionString, extracted_separator, SomethingPrinted, _
                                    DefaultLineSeparator)

                Next
            Else
                ' Group-sorted output follows the editor tree: all nodes under the first root node
                ' are flattened into this list, and each node's group is handled in that order.
                Dim allNodes As New List(Of DevComponents.AdvTree.Node)

                ' An empty tree leaves allNodes empty, so the loop below writes nothing.
                If ApplicationState.CalibrationEditors(cIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                    Call CalibrationGrid2.CalibrationGridModule.CollectTreeNodes(ApplicationState.CalibrationEditors(cIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0), allNodes)
                End If
                For TreeNodeIndex As Integer = 0 To allNodes.Count - 1

                    ' allnodes contains all tree nodes related with SINGLE TABLE
                    'temporary object to understance the type of object that is inside tree node tag property
                    'All nodes contains other objects not custom types for different refernces such as Calibrazione table functions or information about devices
                    Dim tempTreeElement As CalibrationTreeView.CalibrationTreeBuilder.NodeTag


                    ' Each node's DataKey is read as a NodeTag, and its group field gives the
                    ' GRUPPI_ARRAY index used below.
                    tempTreeElement = allNodes.Item(TreeNodeIndex).DataKey

                    gindex = tempTreeElement.GROUP_IS_NODE_IF_MINUS_ONE_THIS_IS_A_MULTIVME_FOLDER 'GROUP OR ROOTGROUP

                    ' The same visibility check, probe, banner and sorted listing as in the
                    ' single-group branch, repeated for each tree node's group.
                    If ApplicationState.Calibrations(cIndex).GRUPPI_ARRAY(gindex).GroupISVisible Then

                        similar = False
                        ' similar is cleared for each group before probing, because a True left
                        ' over from the previous node would otherwise print an empty banner.
                        For i = 1 To ApplicationState.Calibrations(cIndex).num_oggetti

                            If ApplicationState.Calibrations(cIndex).GroupArrayINTContiene(ApplicationState.Calibrations(cIndex).OGGETTI_ARRAY(i).groupNList, cIndex, gindex) Then

                                Call MatchesObjectFilter(cIndex, i, letters, PrintId_Description, PrintId_DisplayID, PrintID_FactoryName, PrintLocalLimits, PrintValuesArray, PrintCurves, Printmaps, similar)

                                If similar Then
                                    Exit For
                                End If


                            End If

                        Next
                        'qui prima della linea di comando a questo punto, non ne trova allora non procede, altrimenti abbiamo una linea separatrice sicuramente di troppo
                        If similar Then
                            ' Banner only after a successful probe, in the same five-line layout
                            ' as the single-group branch.
                            Call GrowLines(Preview_Line_Index, Headers)
                            Headers(Preview_Line_Index) = " "
                            Call GrowLines(Preview_Line_Index, Headers)
                            Headers(Preview_Line_Index) = New String("*"c, MaxLineLength)
                            Call GrowLines(Preview_Line_Index, Headers)
                            Headers(Preview_Line_Index) = ApplicationState.Calibrations(cIndex).GRUPPI_ARRAY(gindex).nome(ApplicationState.LanguageIndex + 1)
                            Call GrowLines(Preview_Line_Index, Headers)
                            Headers(Preview_Line_Index) = New String("*"c, MaxLineLength)
                            Call GrowLines(Preview_Line_Index, Headers)
                            Headers(Preview_Line_Index) = " "

                            Number_of_Items_In_Preview_List = 0
                            ' The sorted list is rebuilt per group, so VisibleGroups holds only
                            ' the current group's objects.
                            BuildSortedList(cIndex, gindex, Nothing, _
                                        PrintId_Description, PrintId_DisplayID, PrintID_FactoryName, PrintLocalLimits, PrintValuesArray, PrintCurves, Printmaps, SortBy_VariableOrSequentialOrder, Number_of_Items_In_Preview_List)
                            For CharPosition = 0 To Number_of_Items_In_Preview_List - 1
                                i = VisibleGroups(CharPosition).ObjectIndex
                                Call AppendObjectLine(cIndex, i, letters, PrintId_Description, PrintId_DisplayID, PrintID_FactoryName, PrintLocalLimits, PrintValuesArray, PrintCurves, Printmaps, _
                            PrintTheseObjects, device_name, device_description_result, rem_remarks, Preview_Line_Index, Length_SelectionString, extracted_separator, SomethingPrinted, _
                                                         DefaultLineSeparator)
                            Next


                        End If
                    End If


                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' Adds to IndexInDbTable the shared axis indexes of one object: types 62, 64 and 67 carry a
    ''' Bp1 axis, types 63, 65 and 68 carry both Bp1 and Bp2. An axis counts only when its factory
    ''' name is non-empty and its index is above 0. Duplicates are skipped, so Bp1 and Bp2 both at
    ''' index 5 add 5 once. The list is changed in place and must not be Nothing.
    ''' </summary>
    Public Sub CollectSharedAxisIndexes(ByVal TheObj As OggettoDescrittoreClassFromDatabase, ByRef IndexInDbTable As List(Of Integer))

        Dim gind As Integer

        With TheObj

            Select Case .tipo

                ' One-axis types: only the Bp1 axis is checked.
                Case 62, 64, 67
                    If .Bp1SharedAxes_FactoryName <> "" Then
                        gind = .Bp1SharedAxes_Index
                        If gind > 0 Then
                            If Not IndexInDbTable.Contains(gind) Then
                                IndexInDbTable.Add(gind)
                            End If
                        End If
                    End If

                ' Two-axis types: Bp1 and Bp2 are checked independently, so either one can be
                ' added without the other.
                Case 63, 65, 68

                    If .Bp1SharedAxes_FactoryName <> "" Then
                        gind = .Bp1SharedAxes_Index
                        If gind > 0 Then
                            If Not IndexInDbTable.Contains(gind) Then
                                IndexInDbTable.Add(gind)
                            End If
                        End If
                    End If
                    If .Bp2SharedAxes_FactoryName <> "" Then
                        gind = .Bp2SharedAxes_Index
                        If gind > 0 Then
                            If Not IndexInDbTable.Contains(gind) Then
                                IndexInDbTable.Add(gind)
                            End If
                        End If
                    End If
            End Select

        End With
    End Sub


    ''' <summary>
    ''' Decides whether object i would appear in the report and, if so, sets similar to True; it
    ''' never sets it back to False, so callers clear it first. The checked text joins the chosen
    ''' identifiers in fixed order: factory name, display identifier, description.
    ''' </summary>
    Public Sub MatchesObjectFilter(ByVal cIndex As Integer, ByVal i As Integer, ByVal letters() As String, _
                      ByVal PrintId_Description As Boolean, ByVal PrintId_DisplayID As Boolean, ByVal PrintID_FactoryName As Boolean, _
                      ByVal PrintLocalLimits As Boolean, ByVal PrintValuesArray As Boolean, ByVal PrintCurves As Boolean, ByVal Printmaps As Boolean, _
                      ByRef similar As Boolean)

        Dim buffer_immissione As String
        Dim dev_o As OggettoDescrittoreClassFromDatabase
        dev_o = ApplicationState.Calibrations(cIndex).OGGETTI_ARRAY(i)
        With dev_o

            buffer_immissione = ""

            If PrintID_FactoryName Then
                If buffer_immissione <> "" Then
                    ' The separator goes only between parts, never before the first, so a single
                    ' chosen identifier is compared bare.
                    buffer_immissione = buffer_immissione & _separator
                End If
                buffer_immissione = buffer_immissione & .FactoryName
            End If

            If PrintId_DisplayID Then
                If buffer_immissione <> "" Then
                    buffer_immissione = buffer_immissione & _separator
                End If
                ' Display identifier and description are taken in the current language, indexed
                ' from LanguageIndex + 1.
                buffer_immissione = buffer_immissione & .DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
            End If

            If PrintId_Description Then
                If buffer_immissione <> "" Then
                    buffer_immissione = buffer_immissione & _separator
                End If
                buffer_immissione = buffer_immissione & .DescrizioneOggetto(ApplicationState.LanguageIndex + 1)
            End If

            ' Every non-empty letter string must occur somewhere in the upper-cased text, since
            ' the three tests are joined with And. Example: letters "TEMP", "", "" with text
            ' "EngTemp_1" gives "ENGTEMP_1", which contains "TEMP", so it passes. With no
            ' identifier chosen, the text is empty and only all-empty filters pass.
            If (Len(letters(0)) = 0 Or InStr(UCase(buffer_immissione), letters(0)) > 0) And _
               (Len(letters(1)) = 0 Or InStr(UCase(buffer_immissione), letters(1)) > 0) And _
               (Len(letters(2)) = 0 Or InStr(UCase(buffer_immissione), letters(2)) > 0) Then

                ' After the text filter, the object must also belong to a category whose export
                ' box is checked; types not listed here never match.
                Select Case .tipo

                    ' Types 1, 6 and 9 print with the values option.
                    Case 1, 6, 9
                        If PrintValuesArray Then
                            similar = True
                        End If
                    ' Types 12 to 20 and 22 to 30 print with the local limits option; type 21 is
                    ' not included.
                    Case 12, 13, 14, 15, 16, 17, 18, 19, 20, _
                         22, 23, 24, 25, 26, 27, 28, 29, 30
                        If PrintLocalLimits Then
                            similar = True
                        End If
                    ' Curve option covers types 60 and 61 as well as the curve types in the next
                    ' case.
                    Case 60, 61
                        If PrintCurves Then
                            similar = True
                        End If
                    Case 2, 4, 7, 62, 64, 67, 72, 74
                        If PrintCurves Then
                            similar = True
                        End If
                    ' Map option covers types 3, 5, 8, 63, 65, 68, 73 and 75.
                    Case 3, 5, 8, 63, 65, 68, 73, 75
                        If Printmaps Then
                            similar = True
                        End If
                End Select
            End If
        End With
    End Sub
  
#End Region
#End Region

#End Region

#Region "    Shared Variables"
#End Region
End Module
End Namespace
