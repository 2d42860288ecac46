' Fills the channel detail panel from the channel row currently selected in the channels
' navigator. LoadChannelDetails reads the DataRow behind the binding source's Current item and
' writes a default back into many DBNull fields. It then pushes each value into numbered
' ChannelsBar items through ChangeItem, or into the CanDati text boxes. The fill runs between
' ExchangeFillingControlsFlag(True) and a second call that hands back the value the first one
' returned. Several items are set more than once: item 30 first from the Type byte, then from
' ELFVarType, representation and NByte, and item 8 first from Signed, then from the ELF variable
' type.
Imports LandaVik.StringModule
Imports LandaVik.LetteraVirgola
Imports DevComponents.DotNetBar
Imports LandaVik
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports IxneLor
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls
Imports IxneLor.FormsModuleAC
Imports AlreTec
Imports System.Numerics
Imports DeviceEditorControlRegistry
Imports DeviceContext

Namespace DeviceCalibration
Partial Module CalibrationImporter

    Sub LoadChannelDetails()

        ' Returns without touching the panel when EditorFlagChannelsBound is False or EditorFlagFillingControls is True.
        If ControlRegistry.EditorFlagChannelsBound = False Then Return

        If ControlRegistry.EditorFlagFillingControls = True Then Return

        ' Without a binding source, or with an empty list, there is no Current row to cast, so the
        ' panel is left as it is.
        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource Is Nothing Then Return

        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count = 0 Then Return

        Dim riga As DataRow

        ' Current is cast to DataRowView, so every later read and every default written below acts
        ' on the DataRow that backs the selected grid row. Writing defaults into DBNull fields
        ' changes that row just by viewing it.
        riga = CType(ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Current, DataRowView).Row

        ' The bar and the groups box are shown only after the guards pass, so an unbound or empty
        ' channel list never reveals them.
        If ControlRegistry.GetChannels().ChannelsBar.Visible = False Then
            ControlRegistry.GetChannels().ChannelsBar.Visible = True
        End If

        If ControlRegistry.GetChannels().GroupBoxGruppi.Visible = False Then ControlRegistry.GetChannels().GroupBoxGruppi.Visible = True

        Dim tutto_cambiato As Boolean

        ' The returned value is kept and passed back to ExchangeFillingControlsFlag at the end,
        ' after every control has been filled, so the whole fill is bracketed by the two calls.
        tutto_cambiato = ExchangeFillingControlsFlag(True)

        ' Item 20 gets False in this slot here and True in the same slot near the end, bracketing
        ' the fill.
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(20, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Default and WriteDefaultValueIfDisabled are given values before the CType calls below,
        ' which cannot convert DBNull.
        If IsDBNull(riga("Default")) = True Then riga("Default") = 0

        If IsDBNull(riga("WriteDefaultValueIfDisabled")) = True Then riga("WriteDefaultValueIfDisabled") = False

        ControlRegistry.GetChannels().CanDatiDefault.Text = CType(riga("Default"), String)

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(24, Nothing, CType(riga("WriteDefaultValueIfDisabled"), Boolean), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(riga("Type")) = True Then riga("Type") = 0

        Dim Defaultriga As Integer
        Dim ridefaultriga As Integer

        ' Val gives a Double that is stored in an Integer, and only the low byte selects the
        ' calibration name. Example: Type 259 (0x103) gives 259 And &HFF = 3, so item 30 shows
        ' CalibrationNames(3) when the list has more than 3 entries.
        Defaultriga = Val(riga("Type"))
        ridefaultriga = Defaultriga And &HFF

        ' A low byte of 0, or one not below CalibrationNames.Count, falls back to
        ' CalibrationNames(0). Item 30 may be set again further down from ELFVarType,
        ' representation and NByte.
        If ridefaultriga > 0 And ridefaultriga < CalibrationNames.Count Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(30, Nothing, CalibrationNames.Item(ridefaultriga), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(30, Nothing, CalibrationNames.Item(0), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
        ' The representation index is read once here. Its label, tiporappr, is matched later
        ' against the item 32 option lists, and LanguageOptions(ricerca) is what item 32 shows
        ' when the label is accepted.
        Dim ricerca As Integer = ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(GetCurrentChannelRow(), "Type")
        Dim tiporappr As String = LanguageOptions(ricerca).Item1

        ' Group 2 is changed with True in its third argument only for representation indexes 0 and
        ' 1.
        Select Case ricerca
            Case 0, 1
                ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(2, Nothing, True, Nothing)
            Case Else
                ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(2, Nothing, False, Nothing)
        End Select

        Dim Nuovoind_tipocorr As Short

        ' When the Channels table has no CorrectionType column, it is added through AggiungiCampo
        ' and this row is treated as correction type 0. The row's own value is not written in that
        ' branch.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("CorrectionType") = False Then

            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Add(AggiungiCampo("CorrectionType", 4, Nothing))

            Nuovoind_tipocorr = 0

        Else
            If IsDBNull(riga("CorrectionType")) = False Then
                Nuovoind_tipocorr = Val(riga("CorrectionType"))
            Else
                riga("CorrectionType") = 0

                Nuovoind_tipocorr = 0
            End If
        End If

        ' Only indexes 0 to 3 are looked up in CorrectionTypeNames. Any other stored value leaves
        ' item 35 unchanged.
        If Nuovoind_tipocorr > -1 And Nuovoind_tipocorr < 4 Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(35, Nothing, CorrectionTypeNames.Item(Nuovoind_tipocorr), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        ' A missing TabAdr is filled with the current position in the binding source. Example: the
        ' third row in the list gets 2.
        If IsDBNull(riga("TabAdr")) = True Then riga("TabAdr") = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(2, Nothing, CType(riga("TabAdr"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        With riga

            ' The loop runs from 0 to extern_UltimoIndicelingua inclusive, giving every language
            ' column a "--" placeholder. Trim is needed because Str puts a leading space before
            ' non-negative numbers: Str(2) is " 2", so the column name becomes "DescL2".
            For IJK As Integer = 0 To IxdeLio.Generico.SharedVars.extern_UltimoIndicelingua

                If IsDBNull(.Item("DescL" & Trim(Str(IJK)))) = True Then .Item("DescL" & Trim(Str(IJK))) = "--"

                If IsDBNull(.Item("VarNameL" & Trim(Str(IJK)))) = True Then .Item("VarNameL" & Trim(Str(IJK))) = "--"

            Next

        End With

        ' Only the selected language's description and variable name reach items 16 and 15. The
        ' loop above makes sure they are not DBNull.
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(16, Nothing, CType(riga.Item("DescL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(15, Nothing, CType(riga.Item("VarNameL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Notes is read only when the column exists. A DBNull note is stored as an empty string
        ' and shown as one.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("Notes") = True Then

            If IsDBNull(riga("Notes")) = False Then
                Dim La_e As String

                La_e = CType(riga("Notes"), String)

                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(70, Nothing, La_e, Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            Else

                riga("Notes") = ""

                Dim La_e As String

                La_e = ""

                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(70, Nothing, La_e, Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            End If

        End If

        If IsDBNull(riga.Item("FactoryName")) Then riga.Item("FactoryName") = "--"

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(0, Nothing, CType(riga.Item("FactoryName"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' A missing Format becomes "0.###" and is written into the row, so the default persists
        ' with the row.
        If IsDBNull(riga.Item("Format")) Then riga.Item("Format") = "0.###"

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(33, Nothing, CType(riga.Item("Format"), String), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(riga.Item("Unit")) Then riga.Item("Unit") = ""

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(34, Nothing, CType(riga.Item("Unit"), String), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        Dim AdEl_scalpar As New GallaNor.ScaleConverter

        ' GetScalingParameters fills AdEl_scalpar from the CalibrationScalings table, using the
        ' row and the "Channel_ScalingID" name. Its G1, O1, G2 and O2 values are then formatted
        ' for the four text boxes with 10S and "." as arguments.
        GallaNor.EvneZa.GetScalingParameters(riga, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings"), "Channel_ScalingID", AdEl_scalpar)

        ControlRegistry.GetChannels().CanDatiG1.Text = NUM_to_STRINGA_decimali_significativi(AdEl_scalpar.G1, 10S, ".")

        ControlRegistry.GetChannels().CanDatiO1.Text = NUM_to_STRINGA_decimali_significativi(AdEl_scalpar.O1, 10S, ".")

        ControlRegistry.GetChannels().CanDatiG2.Text = NUM_to_STRINGA_decimali_significativi(AdEl_scalpar.G2, 10S, ".")

        ControlRegistry.GetChannels().CanDatiO2.Text = NUM_to_STRINGA_decimali_significativi(AdEl_scalpar.O2, 10S, ".")

        ' NByte is defaulted to 0 here because item 5, the IsKnownBandCode test and the ELF error
        ' check below all read it.
        If IsDBNull(riga("NByte")) = True Then riga("NByte") = 0

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(5, Nothing, CType(riga("NByte"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Item 7 gets the UseMaxSize value only when the row is an array and the UseMaxSize column
        ' exists. Every other case passes False in the sixth argument with no value.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("IsArray") = True Then

            If CType(riga.Item("IsArray"), Boolean) = True Then

                If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("UseMaxSize") = True Then

                    ControlRegistry.GetChannels().ChannelsBar.ChangeItem(7, Nothing, CType(riga.Item("UseMaxSize"), Boolean), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Else
                    ControlRegistry.GetChannels().ChannelsBar.ChangeItem(7, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If
            Else
                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(7, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(7, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        ' A missing Address is shown as an empty string but not written back into the row.
        If IsDBNull(riga("Address")) = False Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(1, Nothing, CType(riga.Item("Address"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(1, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        If IsDBNull(riga("Signed")) = True Then riga("Signed") = False

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(8, Nothing, CType(riga("Signed"), Boolean), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' ELFVarType stays 0 when the column is absent, which sends the code below into the
        ' default branches.
        Dim ELFVarType As Byte

        ELFVarType = 0

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("ELFVarType") Then

            If IsDBNull(riga("ELFVarType")) Then
                ELFVarType = 0

                riga("ELFVarType") = ELFVarType
            Else
                ELFVarType = riga("ELFVarType")
            End If

            ' Any nonzero Byte counts as True here. For those types, item 8 is overwritten with
            ' IsELFVarSigned instead of the row's Signed value, and item 9 gets Named. Example:
            ' ELFVarType 3 gives Named True, so item 8 receives False in its sixth argument and
            ' item 9 receives True.
            If ELFVarType Then

                Dim Named As Boolean = ELFVarType = 3

                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(8, Nothing, ActiveDevice.CurrentDevice.IsELFVarSigned(ELFVarType), Nothing, Nothing, Not Named, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(9, Nothing, Named, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            End If
        End If

        ' Item 30, set earlier from the Type byte, is overwritten here. ELFVarType 3,
        ' representation 4 or an NByte that IsKnownBandCode rejects all force CalibrationNames(0)
        ' with False in both flag slots. Otherwise the value is left as it is and both slots get
        ' True.
        If ELFVarType = 3 Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(30, Nothing, CalibrationNames(0), Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            If ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(riga, "Type") = 4 Or
               Not IsKnownBandCode(Convert.ToInt32(riga("NByte"))) Then
                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(30, Nothing, CalibrationNames(0), Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(30, Nothing, Nothing, Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        End If

        Dim nuova_lista As List(Of Tuple(Of String, Integer))

        ' The option list for item 32 depends on ELFVarType. Type 3 offers LanguageOptions 0, 2
        ' and 3, type 2 offers 0 to 4, and every other type offers all six, with 5 placed before
        ' 3. The shown label is LanguageOptions(ricerca) when accepted, otherwise
        ' LanguageOptions(0).
        Select Case ELFVarType
            Case 3
                nuova_lista = New List(Of Tuple(Of String, Integer)) From
                        {
                            LanguageOptions(0),
                            LanguageOptions(2),
                            LanguageOptions(3)
                        }

                ' For type 3 with representation 1, 4 or 5, the current label is passed without
                ' the Contains check. For any other representation, the label is used only if it
                ' is in the list.
                Select Case ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(riga, "Type")
                    Case 1, 4, 5
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(ricerca).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                    Case Else

                        If ExtractLabels(nuova_lista).Contains(tiporappr) Then

                            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(ricerca).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                        Else

                            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(0).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                        End If

                End Select

            Case 2
                nuova_lista = New List(Of Tuple(Of String, Integer)) From
                    {
                        LanguageOptions(0),
                        LanguageOptions(1),
                        LanguageOptions(2),
                        LanguageOptions(3),
                        LanguageOptions(4)
                    }

                ' For type 2, representation 5 always shows option 0. Other representations use
                ' the Contains check.
                Select Case ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(GetCurrentChannelRow(), "Type")
                    Case 5
                        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(0).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                    Case Else

                        If ExtractLabels(nuova_lista).Contains(tiporappr) Then
                            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(ricerca).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        Else
                            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(0).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        End If

                End Select

            Case Else

                nuova_lista = New List(Of Tuple(Of String, Integer)) From
                {
                    LanguageOptions(0),
                    LanguageOptions(1),
                    LanguageOptions(2),
                    LanguageOptions(5),
                    LanguageOptions(3),
                    LanguageOptions(4)
                }

                If ExtractLabels(nuova_lista).Contains(tiporappr) Then
                    ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(ricerca).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Else
                    ControlRegistry.GetChannels().ChannelsBar.ChangeItem(32, Nothing, LanguageOptions(0).Item1, ExtractLabels(nuova_lista), Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If

        End Select

        ' These run after item 32 is set. The error state is keyed on the representation index of
        ' the row returned by GetCurrentChannelRow.
        ControlRegistry.GetChannels().DeterminaVisibilityDefaultCanale()

        SetChannelErrorState(CInt(ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(GetCurrentChannelRow(), "Type")))

        RefreshChannelDefaults()

        If IsDBNull(riga("LoggerMaxPer")) Then
            riga("LoggerMaxPer") = 0
        End If

        Dim LoggerMaxPer As Single = Val(riga("LoggerMaxPer"))

        ' A negative code from ToRangeCode selects the last entry of FactoryNames. Example: with
        ' four names, -1 shows FactoryNames(3).
        Dim enumIndice As Int16 = ToRangeCode(LoggerMaxPer)

        If enumIndice >= 0 Then

            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(41, Nothing, FactoryNames(enumIndice), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(41, Nothing, FactoryNames(UBound(FactoryNames.ToArray)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End If

        If IsDBNull(riga("LoggerNBytes")) Then
            riga("LoggerNBytes") = 0
        End If

        ' LoggerNBytes is defaulted first, so the implicit conversion to Text never meets DBNull.
        ControlRegistry.GetChannels().CanDatiLoggerNBytes.Text = riga("LoggerNBytes")

        If IsDBNull(riga("Logger")) Then
            riga("Logger") = False
        End If

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(40, Nothing, riga("Logger"), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Exportable, Open and Oscilloscope are each read only if their column exists, and each
        ' gets False when DBNull.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("Exportable") Then

            If IsDBNull(riga("Exportable")) Then riga("Exportable") = False

            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(60, Nothing, riga("Exportable"), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End If

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("Open") Then

            If IsDBNull(riga("Open")) Then riga("Open") = False

            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(61, Nothing, riga("Open"), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End If

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("Oscilloscope") Then

            If IsDBNull(riga("Oscilloscope")) Then riga("Oscilloscope") = False

            ' CInt of Boolean True is -1 in Visual Basic, so only a stored value that converts to
            ' -1 checks item 62. A missing column passes False in both flag slots.
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(62, Nothing, CInt(riga("Oscilloscope")) = -1, Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        Else

            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(62, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End If

        ' All four graph limits are defaulted before the first CType to Double, which cannot
        ' convert DBNull. Item 22 needs Min and MaxGraph, and item 25 needs MinGraph and Max.
        If IsDBNull(riga("MinGraph")) = False Then

        Else

            riga("MinGraph") = 0

        End If

        If IsDBNull(riga("Min")) Then riga("Min") = 0

        If IsDBNull(riga("MaxGraph")) Then riga("MaxGraph") = 0

        If IsDBNull(riga("Max")) Then riga("Max") = 0

        If ELFVarType = 3 Then
            ' The graph minimum is bounded by Min and MaxGraph, which are given their DBNull
            ' defaults just above.
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(22, Nothing, PreciseRepresentation(CType(riga("MinGraph"), Double)), Nothing, Nothing, Nothing, Nothing, Nothing, CType(riga("Min"), Double), CType(riga("MaxGraph"), Double), Nothing)
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(22, Nothing, PreciseRepresentation(CType(riga("MinGraph"), Double)), Nothing, Nothing, Nothing, Nothing, Nothing, CType(riga("Min"), Double), CType(riga("MaxGraph"), Double), Nothing)
        End If

        If IsDBNull(riga("MaxGraph")) = False Then

        Else
            riga("MaxGraph") = 0
        End If

        ' Item 25 gets MinGraph and Max as its two bounds, mirroring item 22. Items 21 and 26 get
        ' NaN in those slots.
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(25, Nothing, PreciseRepresentation(CType(riga("MaxGraph"), Double)), Nothing, Nothing, Nothing, Nothing, Nothing, CType(riga("MinGraph"), Double), CType(riga("Max"), Double), Nothing)

        If IsDBNull(riga("Min")) = False Then

        Else

            riga("Min") = 0

        End If

        If ELFVarType = 3 Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(21, Nothing, PreciseRepresentation(CType(riga("Min"), Double)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(21, Nothing, PreciseRepresentation(CType(riga("Min"), Double)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        If IsDBNull(riga("Max")) = False Then

        Else

            riga("Max") = 0

        End If

        If ELFVarType = 3 Then
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(26, Nothing, PreciseRepresentation(CType(riga("Max"), Double)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(26, Nothing, PreciseRepresentation(CType(riga("Max"), Double)), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        ' ASAPName is shown only when the column exists. A DBNull value is stored as an empty
        ' string first.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("ASAPName") Then

            If IsDBNull(riga("ASAPName")) Then riga("ASAPName") = ""

            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(17, Nothing, StringaNonNull(riga("ASAPName")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End If

        ' For ELF-oriented devices, item 1 is marked in error when Address is missing or empty, or
        ' when NByte parses to 0. Example: Address "" with NByte 4 still flags the error.
        If ActiveDevice.CurrentDevice.ElfOriented Then

            Dim isinerror As Boolean

            isinerror = False

            If IsDBNull(riga("Address")) OrElse CType(riga("Address"), String) = "" Then

                isinerror = True

                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(1, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            End If

            If Val(CType(riga("NByte"), String)) = 0 Then
                isinerror = True
            End If

            ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(1, isinerror)

            ' Item 9's sixth argument follows ElfOriented, so it is True here and False in the
            ' other branch. This overrides nothing set in item 9's third argument above.
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(9, Nothing, Nothing, Nothing, Nothing, ActiveDevice.CurrentDevice.ElfOriented, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        Else

            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(9, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End If

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(20, Nothing, Nothing, Nothing, True, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ControlRegistry.GetChannels().ContenitoreCanali_split.Panel2Collapsed = False

        BindGroupColumns(ControlRegistry.GetChannels().ChannelsNavigator, ControlRegistry.GetChannels().CHANNELS_Groups)

        ' The remove-link control is enabled only while at least one group row is selected after
        ' the groups have been rebound.
        ControlRegistry.GetChannels().CHANNELS_eliminaLinkAGruppo.Enabled = (ControlRegistry.GetChannels().CHANNELS_Groups.SelectedRows.Count > 0)

        ' ValidateSelectedRow is called only when the list is non-empty and has a Current item.
        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Count > 0 Then
            If Not ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Current Is Nothing Then
                ValidateSelectedRow("Channels", ControlRegistry.GetChannels().ChannelsNavigator, "Channel_")
            End If
        End If

        ' The flag is handed back before PropertyControlRefresh, so the refresh runs with the flag
        ' value from before the fill.
        ExchangeFillingControlsFlag(tutto_cambiato)

        ControlRegistry.GetChannels().ChannelsBar.PropertyControlRefresh()

    End Sub

End Module
End Namespace
