' Binds a calibration display control to one variable of the selected calibration table. It
' resolves the calibration descriptor, matches the control to exactly one database row, and fills
' the control from that row. Single-value controls get titles, format, limits, size and scaling.
' One-axis and two-axis controls instead get detached row copies, scaling converters, optional
' formula and increment rows, and one or two breakpoint axis rows stored in
' DisplayState.FormStates(WindowIndex). The order matters: the descriptor and the formula variable
' dictionary must be in place before any row lookup or GetFormulaScaling call, and the control's
' address is set last from the matched row.
Imports VallaLin
Imports GallaNor
Imports LandaVik
Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports BitSequenceConversion

Namespace App.Calibration
Partial Friend Class DisplayWindow

#Region "GESTIONE VARIABILI STRUTTURA"

#Region "GESTIONE VARIABILI DIRETTA"

    ''' <summary>
    ''' Returns True once the control is bound, and False when DbMisP is empty, device parameters
    ''' fail to load, no descriptor can be resolved, the variable match is not exactly one row, or a
    ''' shared axis row is missing. DisplayState is written before some of these exits, so a False
    ''' result can still leave a changed Devicename, descriptor name, extension, DataModified flag
    ''' or formula dictionary behind. ActualCtrl is only changed after the single-row match
    ''' succeeds. NewControlFromText is passed through to BitSequenceHelper.LoadDeviceParameters.
    ''' </summary>
    Public Function LoadCalibration(ByVal Formp As System.Windows.Forms.Form, ByRef ActualCtrl As CtrlWinClass, ByVal DbTableP As System.Data.DataTable, ByVal DbDs As System.Data.DataSet, ByVal DbMisP As String, ByRef NewControlFromText As Boolean) As Boolean
        Dim WindowTitle As String
        Dim CalibrationTypes_Filtered_From_ID_Selection() As DataRow
        Dim IndirizzoAssolutoInizioTabSelezionata As ULong
        Dim VarRows() As DataRow
        Dim AddressOfSelectedTable As Int64
        Dim CalibrationTypes_Filtered_From_ID_Selection_Len As Int32
        Dim CalibrationTypes_Filtered_From_Category As DataRow()
        Dim tfm As String
        Dim CalibrationOffsetInt As Integer
        Dim FinalFilterString As String
        Dim CalibrationCategory As Integer
        Dim ReadCalibrationScaling() As DataRow
        Dim G1 As Double
        Dim O1 As Double
        Dim G2 As Double
        Dim O2 As Double
        Dim G3 As Double
        Dim O3 As Double
        Dim ReadCalibrationScalingToBeCheckedForFormulasAs1stField() As DataRow
        Dim CalibrationScaling_Filtered_From_Formula As Double
        Dim CalibrationOffset_Filtered_From_Formula As Double
        Dim BreakPoint1_or_2_or_3 As String
        Dim increment() As DataRow
        Dim CalibrationSharedAxes() As DataRow
        Dim ScaleConverter1 As GallaNor.ScaleConverter
        Dim CalibrationFormulas As DataRow()
        Dim Formula_CalibrationScaling_Filtered_From_Formula As Double
        Dim Formula_CalibrationOffset_Filtered_From_Formula As Double
        Dim CalibrationScaling() As DataRow
        Dim CalibrationScaling1() As DataRow
        Dim CalibrationFormulas1 As DataRow()
        Dim Formula_CalibrationScaling1 As Double
        Dim Formula_CalibrationOffset1 As Double
        Dim ScaleConverter11 As GallaNor.ScaleConverter
        Dim MapCalibrationScaling() As DataRow
        Dim MapCalibrationFormulas() As DataRow
        Dim MapFormula_CalibrationScaling As Double
        Dim MapFormula_CalibrationOffset As Double
        Dim MapScaleConverter As GallaNor.ScaleConverter
        Dim MapIncrement() As DataRow
        Dim CalibrationSharedAxes1() As DataRow
        Dim MapCalibrationScaling1() As DataRow
        Dim MapCalibrationFormulas1() As DataRow
        Dim MapFormula_CalibrationScaling1 As Double
        Dim MapFormula_CalibrationOffset1 As Double
        Dim ScaleConverter12 As GallaNor.ScaleConverter
        Dim CalibrationSharedAxes2() As DataRow
        Dim CalibrationScaling2() As DataRow
        Dim CalibrationFormulas2 As DataRow()
        Dim Formula_CalibrationScaling2 As Double
        Dim Formula_CalibrationOffset2 As Double


        ' In Visual Basic a Nothing string compares equal to "", so both null and empty DbMisP
        ' return False here, before any state is touched.
        If DbMisP = "" Then Return False

        '*** load active selected device ID 
        DisplayState.FormStates(WindowIndex).Base.Devicename = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DbMisP).GetDeviceKeyWithOrWithoutMultiDeviceId()
        ' The window title comes from the control and is passed to LoadDeviceParameters. A failed
        ' load stops the method before any descriptor lookup.
        WindowTitle = CalibrationWindowLoader.GetWindowTitle(ActualCtrl)
        If Not BitSequenceHelper.LoadDeviceParameters(WindowIndex, WindowTitle, NewControlFromText) Then Return False

        ' Stays 0 unless the device is ELF oriented. The only place it is read is the ELF address
        ' calculation at the end.
        AddressOfSelectedTable = 0

        '*** CALIBRATION TYPE SELECTED ********************************************
        CalibrationTypes_Filtered_From_ID_Selection = DbDs.Tables.Item("CalibrationTypes").Select("ID = '" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "'")

        ' When the stored descriptor name matches no CalibrationTypes row, the code falls back to
        ' the window's calibration category. Zero rows of that category return False. Exactly one
        ' row is adopted without asking. Several rows open SelectCalibrationDescriptor so a choice
        ' can be made.
        If CalibrationTypes_Filtered_From_ID_Selection.Length = 0 Then
            '*** forzatura della calibrazione selezionata perché vuota mentre il device ha una calibrazione specifica
            CalibrationTypes_Filtered_From_Category = DbDs.Tables.Item("CalibrationTypes").Select("Category = " & CByte(DisplayState.FormStates(WindowIndex).Base.CalibrationCategory))
            ' Despite its name, this holds the count of the category matches, not of the ID
            ' matches.
            CalibrationTypes_Filtered_From_ID_Selection_Len = CalibrationTypes_Filtered_From_Category.Length
            If CalibrationTypes_Filtered_From_ID_Selection_Len = 0 Then
                '*** se non ci sono calibrazioni di quel tipo esce
                Return False
            End If
            ' A single category match becomes the descriptor. The table is queried again by the
            ' new ID so that later code reads the same ID-filtered array as in the normal path.
            If CalibrationTypes_Filtered_From_ID_Selection_Len = 1 Then
                DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName = CStr(CalibrationTypes_Filtered_From_Category(0).Item("ID"))
                CalibrationTypes_Filtered_From_ID_Selection = DbDs.Tables.Item("CalibrationTypes").Select("ID = '" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "'")
                ' Each category maps to a fixed extension with its leading dot removed. For
                ' example, ".TAB".Trim("."c) gives "TAB". Category 4 reads the extension from an
                ' optional column instead and falls back to "" when that column is absent. Any
                ' other category leaves the stored extension unchanged.
                Select Case CByte(CalibrationTypes_Filtered_From_ID_Selection(0)("Category"))
                    Case 1
                        DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ".TAB".Trim("."c)
                    Case 2
                        DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ".LRN".Trim("."c)
                    Case 3
                        DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ".ECF".Trim("."c)
                    Case 4
                        If DbDs.Tables.Item("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then
                            DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = CalibrationTypes_Filtered_From_ID_Selection(0)("CustomDescriptorCalibrationExtension").ToString.Trim("."c)
                        Else
                            DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ""
                        End If
                End Select

                ' Set because the stored descriptor name was changed here rather than loaded as it
                ' was.
                DataModified = True

            ElseIf CalibrationTypes_Filtered_From_ID_Selection_Len > 1 Then
                '*** FILTRAGGIO VARIABILE SELEZIONATA
                '*** BEGIN *****************************************
                tfm = ""
                ' The dialog writes the chosen descriptor ID into tfm. If the result is not OK,
                ' the ID-filtered array stays empty and the check below returns False.
                If SelectCalibrationDescriptor(DisplayState.FormStates(WindowIndex).Base.CalibrationCategory, DisplayState.FormStates(WindowIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex, tfm, DbDs, WindowIndex, ActualCtrl.VarAddressAndSize.VarSource.FactoryName, "") = System.Windows.Forms.DialogResult.OK Then
                    DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName = tfm
                    CalibrationTypes_Filtered_From_ID_Selection = DbDs.Tables.Item("CalibrationTypes").Select("ID = '" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "'")
                    Select Case CByte(CalibrationTypes_Filtered_From_ID_Selection(0)("Category"))
                        Case 1
                            DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ".TAB".Trim("."c)
                        Case 2
                            DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ".LRN".Trim("."c)
                        Case 3
                            DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ".ECF".Trim("."c)
                        Case 4
                            If DbDs.Tables.Item("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then
                                DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = CalibrationTypes_Filtered_From_ID_Selection(0)("CustomDescriptorCalibrationExtension").ToString.Trim("."c)
                            Else
                                DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot = ""
                            End If
                    End Select

                    ' Same reason as the single-match case: the descriptor came from a user
                    ' choice, so the window data counts as modified.
                    DataModified = True
                    '*** END *****************************************
                End If
            End If
        End If

        ' Covers the case where the selection dialog was cancelled. In that case nothing was found
        ' by ID after the fallback.
        If CalibrationTypes_Filtered_From_ID_Selection.Length = 0 Then
            Return False
        End If

        '** Load dell'indirizzo relativo al tab selezionato **************************
        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DbMisP).ElfOriented Then
            ' For ELF-oriented devices, the table start is taken from the descriptor row's Address
            ' text, parsed by StringModule.ValTollerante_BinEsaDecSeparatori. It is later
            ' subtracted from the variable address to get the offset.
            AddressOfSelectedTable = CLng(StringModule.ValTollerante_BinEsaDecSeparatori(CStr(CalibrationTypes_Filtered_From_ID_Selection(0)("Address")), False))
        End If
        ' The absolute start of the selected table is taken from window state. It is read only by
        ' the non-ELF address calculation at the end.
        IndirizzoAssolutoInizioTabSelezionata = DisplayState.FormStates(WindowIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
        ' Formulas are loaded once per window state into a fresh dictionary. Every
        ' GetFormulaScaling call below reads that dictionary. If the load returns False, the flag
        ' stays False and the next call retries with a new dictionary.
        If Not DisplayState.FormStates(WindowIndex).FormuleCaricate Then
            DisplayState.FormStates(WindowIndex).ListaVariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
            DisplayState.FormStates(WindowIndex).FormuleCaricate = LoadCalibrationFormulas(DisplayState.FormStates(WindowIndex).ListaVariabiliFormule, DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName)
        End If
        '*******************************************************************************

        VarRows = New DataRow() {}
        'Trova l'Indice della variabile corrispondente
        '*** inizio testing feature per test ricerca variabile
        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DbMisP).ElfOriented Then
            ' ELF devices match the variable by its FactoryName within the current descriptor.
            ' Non-ELF devices match it by byte offset instead.
            Dim FactoryName As String = ActualCtrl.VarAddressAndSize.VarSource.FactoryName
            ' For example, factory name "A" and descriptor "D" give "(FactoryName='A') AND
            ' (CalibrationTypeID='D')". The Validated and Open clauses are appended only when
            ' those columns exist.
            Dim FinalElfFilterString As String = "(FactoryName='" & FactoryName & "') AND (CalibrationTypeID='" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')"
            If DbTableP.Columns.Contains("Validated") Then FinalElfFilterString += " AND (Validated=true)"
            If DbTableP.Columns.Contains("Open") Then
                ' Only when the database is flagged as encrypted are rows restricted to those
                ' marked Open.
                If DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted Then FinalElfFilterString += " AND (Open = True)"
            End If
            VarRows = DbTableP.Select(FinalElfFilterString)
            ' Receives the matched rows, the factory name and the ELF flag. It is called before
            ' the single-row check below.
            CommonModuleAC.RiduciRigheInBaseACase2(VarRows, "FactoryName", FactoryName, True, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DbMisP).ElfOriented)
        Else
            'Trova l'Indice della variabile corrispondente
            CalibrationOffsetInt = CInt(ActualCtrl.VarAddressAndSize.VarSource.CalibrationOffset)

            '*** CASO OFFSET BASE TYPE E CATEGORIA DI CALIBRAZIONE

            FinalFilterString = "(OffsetByte=" & CalibrationOffsetInt & ") AND (CalibrationTypeID='" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')"
            If DbTableP.Columns.Contains("Open") Then
                If DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted Then FinalFilterString += " AND (Open = True)"
            End If
            ' Non-ELF matching has no Validated clause; only the Open restriction applies.
            VarRows = DbTableP.Select(FinalFilterString)
        End If
        '***fine testing feature per test ricerca variabile
        If VarRows.Length <> 1 Then
            ' Zero matches and ambiguous matches are rejected alike. Every later step reads
            ' VarRows(0) as the only variable row.
            Return False
        End If
        ' From here on the control is changed. It is bound to DbMisP, marked as updatable, and
        ' given the base form names resolved for the device.
        ActualCtrl.DbMisBasePuro_set(DbMisP)
        ActualCtrl.CtrlAggiornabile = True
        '*** Get Base Form ***********************************************
        Dim deviceFileName As String = ""
        Dim FullFormName As String = ""
        Dim DescriptionOfSpecificDevice As String = ""
        '************************
        MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(DisplayState.FormStates(WindowIndex).Base.DeviceCompleFileName_full, deviceFileName, FullFormName, DescriptionOfSpecificDevice)

        ' The three strings filled by the DeviceXmlStore call just above are stored on the
        ' control.
        ActualCtrl.DbMis_set(deviceFileName, FullFormName, DescriptionOfSpecificDevice)
        '******************************************************************
        Select Case ActualCtrl.tipo
            Case 103, 123
                ' The representation type is reset and then adjusted in a fixed order, where later
                ' steps override earlier ones: the database column, then Signed, then Type.
                ActualCtrl.DtbRepresentationAndControlType = 0

                ' The column is optional. Without it the representation type stays 0.
                If VarRows(0).Table.Columns.Contains("Var_RepresentationType") Then
                    Dim tmpINT As Integer = CInt(VarRows(0)("Var_RepresentationType"))
                    If ActualCtrl.DtbRepresentationAndControlType <> tmpINT Then
                        ActualCtrl.DtbRepresentationAndControlType = tmpINT
                    End If
                End If

                ' Comparison binds tighter than Not, so this reads as Not (Signed = False),
                ' meaning it is true when Signed is true. For example, a representation type of 0
                ' with Signed true becomes 256. A non-zero database value is kept.
                If ActualCtrl.DtbRepresentationAndControlType = 0 And Not CBool(VarRows(0)("Signed")) = False Then
                    ActualCtrl.DtbRepresentationAndControlType = 256

                End If

                ' Applied last, so Type 6 or 50 always ends as 1024. For example, 0 becomes 256
                ' through Signed and then 1024 through Type 6.
                Select Case CInt(VarRows(0)("Type"))
                    Case 6, 50
                        '*** forzatura per variabile FLOAT !!!!
                        ActualCtrl.DtbRepresentationAndControlType = 1024
                End Select

                ' Older tables may lack ELFVarType. In that case 0 is stored.
                If VarRows(0).Table.Columns.Contains("ELFVarType") Then
                    ActualCtrl.DtbELFVarType = CByte(VarRows(0)("ELFVarType"))
                Else
                    ActualCtrl.DtbELFVarType = 0
                End If


                ' The active representation starts equal to the database value. The same
                ' Dtb/Custom pairing is used for title, format, scaling, limits and unit below.
                ActualCtrl.RepresentationAndControlType = ActualCtrl.DtbRepresentationAndControlType
                ' Str(0) yields " 0" and Trim removes the space, so the column read is
                ' "VarNameL0". Only languages 0 and 1 are loaded. DisplayState.LanguageIndex then
                ' picks one of them for the custom title and description.
                ActualCtrl.DtbTitle(0) = CStr(VarRows(0).Item("VarNameL" & Trim(Str(0))))
                ActualCtrl.DtbDescription(0) = CStr(VarRows(0).Item("DescL" & Trim(Str(0))))

                ActualCtrl.DtbTitle(1) = CStr(VarRows(0).Item("VarNameL" & Trim(Str(1))))
                ActualCtrl.DtbDescription(1) = CStr(VarRows(0).Item("DescL" & Trim(Str(1))))

                ActualCtrl.CustomTitle = ActualCtrl.DtbTitle(DisplayState.LanguageIndex)
                ActualCtrl.CustomDescription = ActualCtrl.DtbDescription(DisplayState.LanguageIndex)

                ActualCtrl.DtbFormat = CStr(VarRows(0)("Var_Format"))

                ActualCtrl.CustomFormat = ActualCtrl.DtbFormat
                ' The scaling row is found through the variable's Var_ScalingID. If no row
                ' matches, DtbScaling and CustomScaling keep whatever they held before.
                ReadCalibrationScaling = DbDs.Tables.Item("CalibrationScalings").Select("(ID='" & CStr(VarRows(0)("Var_ScalingID")) & "')")
                If ReadCalibrationScaling.Length > 0 Then
                    G1 = CDbl(ReadCalibrationScaling(0).Item("G1"))
                    O1 = CDbl(ReadCalibrationScaling(0).Item("O1"))
                    G2 = CDbl(ReadCalibrationScaling(0).Item("G2"))
                    O2 = CDbl(ReadCalibrationScaling(0).Item("O2"))
                    ' G3 and O3 are optional columns and default to 1 and 0. G1, O1, G2 and O2
                    ' must exist, or the Item reads fail.
                    If ReadCalibrationScaling(0).Table.Columns.Contains("G3") Then
                        G3 = CDbl(ReadCalibrationScaling(0).Item("G3"))
                    Else
                        G3 = 1
                    End If
                    If ReadCalibrationScaling(0).Table.Columns.Contains("O3") Then
                        O3 = CDbl(ReadCalibrationScaling(0).Item("O3"))
                    Else
                        O3 = 0
                    End If

                    ' The constructor gets the six values read above, followed by the fixed
                    ' arguments 1, 0, 0, 0, 0.
                    ActualCtrl.DtbScaling = New ScaleConverter(G1, O1, G2, O2, G3, O3, 1, 0, 0, 0, 0)

                    ' CustomScaling receives the Clone result rather than the same reference as
                    ' DtbScaling.
                    ActualCtrl.CustomScaling = DirectCast(ActualCtrl.DtbScaling.Clone, GallaNor.ScaleConverter)
                End If

                If DbTableP.DataSet.Tables.Contains("CalibrationFormulas") Then
                    ' A formula applies only when its ID matches Var_FormulaID within the current
                    ' descriptor. Existence of the table is checked on DbTableP's DataSet, while
                    ' the rows are read from DbDs.
                    ReadCalibrationScalingToBeCheckedForFormulasAs1stField = DbDs.Tables.Item("CalibrationFormulas").Select("(ID='" & CStr(VarRows(0)("Var_FormulaID")) & "') AND (CalibrationTypeID = '" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')")
                    ' Only exactly one match is used. No match or several matches keep the scaling
                    ' built from CalibrationScalings.
                    If ReadCalibrationScalingToBeCheckedForFormulasAs1stField.Length = 1 Then
                        ' NByteSingleValue and the shared formula dictionary are passed along with
                        ' ActualCtrl.DtbScaling. CustomScaling is re-cloned right after, so it
                        ' follows whatever this step leaves in DtbScaling.
                        EvneZa.GetFormulaScaling(CStr(ReadCalibrationScalingToBeCheckedForFormulasAs1stField(0).Item("Formula")), DisplayState.FormStates(WindowIndex).ListaVariabiliFormule, CInt(VarRows(0)("NByteSingleValue")), CalibrationScaling_Filtered_From_Formula, CalibrationOffset_Filtered_From_Formula, ActualCtrl.DtbScaling)
                        ActualCtrl.CustomScaling = DirectCast(ActualCtrl.DtbScaling.Clone, GallaNor.ScaleConverter)
                    End If
                End If

                ' Edit limits come straight from Var_MinEdit and Var_MaxEdit. The custom
                ' text-control limits start equal to them.
                ActualCtrl.DtbLimMinimum_ING_scaled = CDbl(VarRows(0)("Var_MinEdit"))
                ActualCtrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = ActualCtrl.DtbLimMinimum_ING_scaled
                ActualCtrl.DtbLimMaximum_ING_scaled = CDbl(VarRows(0)("Var_MaxEdit"))
                ActualCtrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = ActualCtrl.DtbLimMaximum_ING_scaled
                ActualCtrl.DtbNByte = CInt(VarRows(0)("NByte"))
                '*** impostazione campo variabile usato in assenza di calibro !!
                If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ActualCtrl.DbMisBasePuro_get()).ElfOriented Then
                    ' For ELF devices, both the designed size and the custom size take the
                    ' database NByte. Both are indexed by DisplayState.IsTooltipShown.
                    ActualCtrl.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = ActualCtrl.DtbNByte
                    ActualCtrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = ActualCtrl.DtbNByte
                End If

                ' The unit text becomes the auxiliary text. The colours, positions and font below
                ' are copied from DisplayState fields and constants, not from the row.
                ActualCtrl.DtbAuxiliaryText = CStr(VarRows(0)("Var_Unit"))
                ActualCtrl.CustomAuxiliaryText = ActualCtrl.DtbAuxiliaryText
                ActualCtrl.CustomTitleForeColor = DisplayState.MaxRows
                ActualCtrl.CustomTitleBackColor = DisplayState.MaxColumns
                ActualCtrl.CustomValueForecolor = DisplayState.RowSpacing
                ActualCtrl.CustomValueBackcolor = DisplayState.ColumnSpacing
                ActualCtrl.CustomTitlePosition = 1
                ActualCtrl.CustomAuxiliaryTextPosition = 1
                ActualCtrl.ControlFont = DisplayState.DisplayFont
            Case 104, 124
                ' The one-axis path fills the same titles and descriptions as the single-value
                ' path. It then keeps its data in window state rather than on the control.
                ActualCtrl.DtbTitle(0) = CStr(VarRows(0).Item("VarNameL" & Trim(Str(0))))
                ActualCtrl.DtbDescription(0) = CStr(VarRows(0).Item("DescL" & Trim(Str(0))))

                ActualCtrl.DtbTitle(1) = CStr(VarRows(0).Item("VarNameL" & Trim(Str(1))))
                ActualCtrl.DtbDescription(1) = CStr(VarRows(0).Item("DescL" & Trim(Str(1))))

                ActualCtrl.CustomTitle = ActualCtrl.DtbTitle(DisplayState.LanguageIndex)
                ActualCtrl.CustomDescription = ActualCtrl.DtbDescription(DisplayState.LanguageIndex)

                ' NewRow creates a detached row with DbTableP's schema. Copying the cloned
                ' ItemArray fills it with the variable's values without tying it to the database
                ' row.
                DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow = DbTableP.NewRow
                DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow.ItemArray = CType(VarRows(0).ItemArray.Clone, Object())

                ' The variable's Type decides two flags. 62, 64 and 67 mean the axis comes from
                ' CalibrationSharedAxes. 72 and 74 mark VirtualBP, which skips axis scaling below.
                CalibrationCategory = CInt(VarRows(0)("Type"))

                '*** tipo indice per mappe ad asse condiviso
                Select Case CalibrationCategory
                    Case 62, 64, 67
                        DisplayState.FormStates(WindowIndex).CalibrationSharedAxesBased = True
                    Case Else
                        DisplayState.FormStates(WindowIndex).CalibrationSharedAxesBased = False
                End Select

                Select Case CalibrationCategory
                    Case 72, 74
                        DisplayState.FormStates(WindowIndex).VirtualBP = True
                    Case Else
                        DisplayState.FormStates(WindowIndex).VirtualBP = False
                End Select

                '*** SALVO LE IMPOSTAZIONI DI SCALING DEI VALORI
                CalibrationScaling = DbDs.Tables.Item("CalibrationScalings").Select("(ID='" & CStr(VarRows(0)("Var_ScalingID")) & "')")
                ' A matching scaling row is required here, because element 0 is read directly.
                DisplayState.FormStates(WindowIndex).CalibrationArrayElementScalingVObject = New ScaleConverter(CalibrationScaling(0))

                If DbTableP.DataSet.Tables.Contains("CalibrationFormulas") Then
                    CalibrationFormulas = DbDs.Tables.Item("CalibrationFormulas").Select("(ID='" & CStr(VarRows(0)("Var_FormulaID")) & "') AND (CalibrationTypeID='" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')")
                    If CalibrationFormulas.Length = 1 Then
                        ' A single matching formula row is copied into a detached row. Its formula
                        ' result then replaces the table scaling, but only when that scaling
                        ' object exists.
                        DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormulaVDataRow = DbDs.Tables.Item("CalibrationFormulas").NewRow
                        DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormulaVDataRow.ItemArray = CType(CalibrationFormulas(0).ItemArray.Clone, Object())
                        ScaleConverter1 = New ScaleConverter
                        EvneZa.GetFormulaScaling(CStr(CalibrationFormulas(0).Item("Formula")), DisplayState.FormStates(WindowIndex).ListaVariabiliFormule, CInt(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue")), Formula_CalibrationScaling_Filtered_From_Formula, Formula_CalibrationOffset_Filtered_From_Formula, ScaleConverter1)
                        If DisplayState.FormStates(WindowIndex).CalibrationArrayElementScalingVObject IsNot Nothing Then
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementScalingVObject = CType(ScaleConverter1.Clone, ScaleConverter)
                        End If
                    End If
                End If
                If DbTableP.DataSet.Tables.Contains("Increments") Then
                    ' Unlike the two-axis path, the increment lookup runs even when
                    ' Var_IncrementID is empty. Only a single match is copied.
                    increment = DbDs.Tables.Item("Increments").Select("(ID='" & CStr(VarRows(0)("Var_IncrementID")) & "')")
                    If increment.Length = 1 Then
                        DisplayState.FormStates(WindowIndex).CalibrationArrayElementIncrementVDataRow = DbDs.Tables.Item("Increments").NewRow
                        DisplayState.FormStates(WindowIndex).CalibrationArrayElementIncrementVDataRow.ItemArray = CType(increment(0).ItemArray.Clone, Object())
                    End If
                End If

                ' The axis columns are read with the "BreakPoint1_" prefix in both the shared and
                ' the specific case.
                BreakPoint1_or_2_or_3 = "BreakPoint1_"
                If DisplayState.FormStates(WindowIndex).CalibrationSharedAxesBased Then
                    ' A shared axis is found by the variable's BreakPoint1_FactoryName. When no
                    ' axis row matches, the method returns False after window state has already
                    ' been changed.
                    CalibrationSharedAxes = DbDs.Tables.Item("CalibrationSharedAxes").Select("FactoryName='" & CStr(VarRows(0)(BreakPoint1_or_2_or_3 & "FactoryName")) & "'")
                    If CalibrationSharedAxes.Length = 0 Then Return False
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow = DbTableP.NewRow()
                    ' The shared axis row's values are copied by CopyMatchingColumns into a
                    ' detached row with the variable table's schema.
                    CopyMatchingColumns(CalibrationSharedAxes(0), DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow)
                    '*** TRATTAMENTO REFERENCE CHANNEL
                    If EvneZa.ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                        If CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow("BreakPoint1_ReferenceChannel")) = "" Then
                            If CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_ReferenceChannel")) <> "" Then
                                DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow("BreakPoint1_ReferenceChannel") = CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_ReferenceChannel"))
                            End If
                        End If
                    End If
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
                Else
                    '*** CASO ASSE SPECIFICO
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow = DbTableP.NewRow()
                    ' For a specific axis, the axis row is simply a copy of the values row. The
                    ' variable's own BreakPoint1_ columns then serve as the axis definition.
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow.ItemArray = CType(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow.ItemArray.Clone, Object())
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
                End If

                ' Axis scaling and formula are read through the prefix, from whichever row was
                ' built above. For VirtualBP, this path leaves Scaling1Object unchanged.
                If Not DisplayState.FormStates(WindowIndex).VirtualBP Then
                    ' As with the value scaling, element 0 is read without a length check, so a
                    ' matching scaling row is required.
                    CalibrationScaling1 = DbDs.Tables.Item("CalibrationScalings").Select("(ID='" & CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow.Item(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix & "ScalingID")) & "')")
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling1Object = New ScaleConverter(CalibrationScaling1(0))
                    '*** TRATTAMENTO SCALFORMULA
                    If DbTableP.DataSet.Tables.Contains("CalibrationFormulas") Then
                        CalibrationFormulas1 = DbDs.Tables.Item("CalibrationFormulas").Select("(ID='" & CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow.Item(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix & "FormulaID")) & "') AND (CalibrationTypeID='" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')")
                        If CalibrationFormulas1.Length = 1 Then
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormula1DataRow = DbDs.Tables.Item("CalibrationFormulas").NewRow
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormula1DataRow.ItemArray = CType(CalibrationFormulas1(0).ItemArray.Clone, Object())
                            ScaleConverter11 = New ScaleConverter
                            ' The formula for axis 1 uses the axis row's NByteSingleValue, not the
                            ' value row's.
                            EvneZa.GetFormulaScaling(CStr(CalibrationFormulas1(0).Item("Formula")), DisplayState.FormStates(WindowIndex).ListaVariabiliFormule, CInt(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow("NByteSingleValue")), Formula_CalibrationScaling1, Formula_CalibrationOffset1, ScaleConverter11)
                            If DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling1Object IsNot Nothing Then
                                DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling1Object = CType(ScaleConverter11.Clone, ScaleConverter)
                            End If
                        End If
                    End If
                End If
            Case 105, 125
                ' The two-axis path repeats the one-axis loading for the values and axis 1, then
                ' adds a second axis built the same way.
                ActualCtrl.DtbTitle(0) = CStr(VarRows(0).Item("VarNameL" & Trim(Str(0))))
                ActualCtrl.DtbDescription(0) = CStr(VarRows(0).Item("DescL" & Trim(Str(0))))

                ActualCtrl.DtbTitle(1) = CStr(VarRows(0).Item("VarNameL" & Trim(Str(1))))
                ActualCtrl.DtbDescription(1) = CStr(VarRows(0).Item("DescL" & Trim(Str(1))))

                ActualCtrl.CustomTitle = ActualCtrl.DtbTitle(DisplayState.LanguageIndex)
                ActualCtrl.CustomDescription = ActualCtrl.DtbDescription(DisplayState.LanguageIndex)

                DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow = DbTableP.NewRow
                DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow.ItemArray = CType(VarRows(0).ItemArray.Clone, Object())

                CalibrationCategory = CInt(VarRows(0)("Type"))

                '*** tipo indice per mappe ad asse condiviso
                Select Case CalibrationCategory
                    ' For two axes, shared-axis Types are 63, 65 and 68, and VirtualBP Types are
                    ' 73 and 75.
                    Case 63, 65, 68
                        DisplayState.FormStates(WindowIndex).CalibrationSharedAxesBased = True
                    Case Else
                        DisplayState.FormStates(WindowIndex).CalibrationSharedAxesBased = False
                End Select

                Select Case CalibrationCategory
                    Case 73, 75
                        DisplayState.FormStates(WindowIndex).VirtualBP = True
                    Case Else
                        DisplayState.FormStates(WindowIndex).VirtualBP = False
                End Select

                '*** SALVO LE IMPOSTAZIONI DI SCALING DEI VALORI
                MapCalibrationScaling = DbDs.Tables.Item("CalibrationScalings").Select("(ID='" & CStr(VarRows(0)("Var_ScalingID")) & "')")
                ' As in the one-axis path, element 0 of the scaling match is read directly, so a
                ' matching scaling row must exist.
                DisplayState.FormStates(WindowIndex).CalibrationArrayElementScalingVObject = New ScaleConverter(MapCalibrationScaling(0))

                If DbTableP.DataSet.Tables.Contains("CalibrationFormulas") Then
                    MapCalibrationFormulas = DbDs.Tables.Item("CalibrationFormulas").Select("(ID='" & CStr(VarRows(0)("Var_FormulaID")) & "') AND (CalibrationTypeID='" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')")
                    If MapCalibrationFormulas.Length = 1 Then
                        DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormulaVDataRow = DbDs.Tables.Item("CalibrationFormulas").NewRow
                        DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormulaVDataRow.ItemArray = CType(MapCalibrationFormulas(0).ItemArray.Clone, Object())
                        MapScaleConverter = New ScaleConverter
                        EvneZa.GetFormulaScaling(CStr(MapCalibrationFormulas(0).Item("Formula")), DisplayState.FormStates(WindowIndex).ListaVariabiliFormule, CInt(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow.Item("NByteSingleValue")), MapFormula_CalibrationScaling, MapFormula_CalibrationOffset, MapScaleConverter)
                        If DisplayState.FormStates(WindowIndex).CalibrationArrayElementScalingVObject IsNot Nothing Then
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementScalingVObject = CType(MapScaleConverter.Clone, ScaleConverter)
                        End If
                    End If
                End If
                If DbTableP.DataSet.Tables.Contains("Increments") Then
                    ' Here an empty Var_IncrementID skips the increment lookup altogether.
                    If StringModule.StringaNonNull(VarRows(0)("Var_IncrementID")) <> "" Then
                        MapIncrement = DbDs.Tables.Item("Increments").Select("(ID='" & CStr(VarRows(0)("Var_IncrementID")) & "')")
                        If MapIncrement.Length = 1 Then
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementIncrementVDataRow = DbDs.Tables.Item("Increments").NewRow
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementIncrementVDataRow.ItemArray = CType(MapIncrement(0).ItemArray.Clone, Object())
                        End If
                    End If
                End If

                If DisplayState.FormStates(WindowIndex).CalibrationSharedAxesBased Then
                    CalibrationSharedAxes1 = DbDs.Tables.Item("CalibrationSharedAxes").Select("FactoryName='" & CStr(VarRows(0)("BreakPoint1_FactoryName")) & "'")
                    ' A missing shared axis 1 returns False with window state already partly
                    ' filled.
                    If CalibrationSharedAxes1.Length = 0 Then Return False
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow = DbTableP.NewRow()
                    CopyMatchingColumns(CalibrationSharedAxes1(0), DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow)
                    '*** TRATTAMENTO REFERENCE CHANNEL
                    If EvneZa.ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                        If CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow("BreakPoint1_ReferenceChannel")) = "" Then
                            If CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_ReferenceChannel")) <> "" Then
                                DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow("BreakPoint1_ReferenceChannel") = CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow("BreakPoint1_ReferenceChannel"))
                            End If
                        End If
                    End If
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
                Else
                    '*** CASO ASSE SPECIFICO
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow = DbTableP.NewRow()
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow.ItemArray = CType(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow.ItemArray.Clone, Object())
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix = "BreakPoint1_"
                End If

                ' When VirtualBP is not set, axis 1 scaling and formula come from the tables.
                ' Otherwise a converter with fixed arguments is used, because no formula limits
                ' apply.
                If Not DisplayState.FormStates(WindowIndex).VirtualBP Then
                    MapCalibrationScaling1 = DbDs.Tables.Item("CalibrationScalings").Select("(ID='" & CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow.Item(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix & "ScalingID")) & "')")
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling1Object = New ScaleConverter(MapCalibrationScaling1(0))
                    '*** TRATTAMENTO SCALFORMULA
                    If DbTableP.DataSet.Tables.Contains("CalibrationFormulas") Then
                        MapCalibrationFormulas1 = DbDs.Tables.Item("CalibrationFormulas").Select("(ID='" & CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow.Item(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1Prefix & "FormulaID")) & "') AND (CalibrationTypeID='" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')")
                        If MapCalibrationFormulas1.Length = 1 Then
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormula1DataRow = DbDs.Tables.Item("CalibrationFormulas").NewRow
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormula1DataRow.ItemArray = CType(MapCalibrationFormulas1(0).ItemArray.Clone, Object())
                            ScaleConverter12 = New ScaleConverter
                            EvneZa.GetFormulaScaling(CStr(MapCalibrationFormulas1(0).Item("Formula")), DisplayState.FormStates(WindowIndex).ListaVariabiliFormule, CInt(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp1DataRow("NByteSingleValue")), MapFormula_CalibrationScaling1, MapFormula_CalibrationOffset1, ScaleConverter12)
                            If DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling1Object IsNot Nothing Then
                                DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling1Object = CType(ScaleConverter12.Clone, ScaleConverter)
                            End If
                        End If
                    End If
                Else
                    '*** NON CI SONO FORMULE LIMIT SE IL CALCOLO E' VIRTUALE DEL PAREGGIAMENTO
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling1Object = New ScaleConverter(1, 0, 0, 1, 1, 0, 1, 0, 0, 0, 0)
                End If

                ' Axis 2 is resolved like axis 1, but from BreakPoint2_FactoryName.
                If DisplayState.FormStates(WindowIndex).CalibrationSharedAxesBased Then
                    CalibrationSharedAxes2 = DbDs.Tables.Item("CalibrationSharedAxes").Select("FactoryName='" & CStr(VarRows(0)("BreakPoint2_FactoryName")) & "'")
                    If CalibrationSharedAxes2.Length = 0 Then Return False
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow = DbTableP.NewRow()
                    CopyMatchingColumns(CalibrationSharedAxes2(0), DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow)
                    '*** TRATTAMENTO REFERENCE CHANNEL
                    If EvneZa.ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                        ' A shared axis row stores its data under BreakPoint1_ columns even when
                        ' it serves as axis 2. So the check and the write use BreakPoint1_ on the
                        ' axis row, while the inherited value comes from the variable's
                        ' BreakPoint2_ column.
                        If CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow("BreakPoint1_ReferenceChannel")) = "" Then
                            If CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow("BreakPoint2_ReferenceChannel")) <> "" Then
                                DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow("BreakPoint1_ReferenceChannel") = CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow("BreakPoint2_ReferenceChannel"))
                            End If
                        End If
                    End If

                    '* NOTE this is only for the introduction of reference channel capability for Map at shared axis
                    'associated with a specific channel seizing data to control variable
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2Prefix = "BreakPoint1_"
                Else
                    ' For a specific second axis, the copied values row is read through its
                    ' BreakPoint2_ columns, which is why the prefix differs from the shared case.
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow = DbTableP.NewRow()
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow.ItemArray = CType(DisplayState.FormStates(WindowIndex).CalibrationArrayElementValuesDataRow.ItemArray.Clone, Object())
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2Prefix = "BreakPoint2_"
                End If
                ' For axis 2, the table scaling is replaced by a formula result only when exactly
                ' one formula matches. VirtualBP again uses the fixed-argument converter.
                If Not DisplayState.FormStates(WindowIndex).VirtualBP Then
                    CalibrationScaling2 = DbDs.Tables.Item("CalibrationScalings").Select("(ID='" & CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow.Item(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2Prefix & "ScalingID")) & "')")
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling2Object = New ScaleConverter(CalibrationScaling2(0))
                    '********** TRATTAMENTO SCALING FORMULE 
                    If DbTableP.DataSet.Tables.Contains("CalibrationFormulas") Then
                        CalibrationFormulas2 = DbDs.Tables.Item("CalibrationFormulas").Select("(ID='" & CStr(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow.Item(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2Prefix & "FormulaID")) & "') AND (CalibrationTypeID='" & DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName & "')")
                        If CalibrationFormulas2.Length = 1 Then
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormula2DataRow = DbDs.Tables.Item("CalibrationFormulas").NewRow
                            DisplayState.FormStates(WindowIndex).CalibrationArrayElementFormula2DataRow.ItemArray = CType(CalibrationFormulas2(0).ItemArray.Clone, Object())
                            Dim ScaleConverter13 As GallaNor.ScaleConverter = New ScaleConverter
                            ' The formula for axis 2 uses NByteSingleValue from the axis 2 row.
                            EvneZa.GetFormulaScaling(CStr(CalibrationFormulas2(0).Item("Formula")), DisplayState.FormStates(WindowIndex).ListaVariabiliFormule, CInt(DisplayState.FormStates(WindowIndex).CalibrationArrayElementBp2DataRow("NByteSingleValue")), Formula_CalibrationScaling2, Formula_CalibrationOffset2, ScaleConverter13)
                            If DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling2Object IsNot Nothing Then
                                DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling2Object = CType(ScaleConverter13.Clone, ScaleConverter)
                            End If
                        End If
                    End If
                Else
                    DisplayState.FormStates(WindowIndex).CalibrationArrayElementScaling2Object = New ScaleConverter(1, 0, 0, 1, 1, 0, 1, 0, 0, 0, 0)
                End If
        End Select

        '*** SETTO ELF O TAB A SECONDA DEL DEVICE
        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(ActualCtrl.DbMisBasePuro_get()).ElfOriented Then
            ' For ELF devices the offset is the variable address minus the table start. For
            ' example, if the addresses parse to 4160 and 4096, the offset is 64 and the full
            ' address is 4160.
            ActualCtrl.VarAddressAndSize.VarSource.CalibrationOffset = CLng(CULng(StringModule.ValTollerante_BinEsaDecSeparatori(CStr(VarRows(0).Item("Address")), False)) - AddressOfSelectedTable)
            ActualCtrl.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).SetAddress(CULng(StringModule.ValTollerante_BinEsaDecSeparatori(CStr(VarRows(0).Item("Address")), False)))
        Else
            ' For non-ELF devices the full address is the table start plus the stored offset. For
            ' example, 4096 + 64 gives 4160.
            ActualCtrl.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).SetAddress(CULng(IndirizzoAssolutoInizioTabSelezionata + ActualCtrl.VarAddressAndSize.VarSource.CalibrationOffset))
        End If
        ' Set on every successful path just before returning True, whatever the tipo.
        ActualCtrl.UMisEn = 1
        Return True
    End Function

#End Region


#End Region

End Class
End Namespace
