' Holds the state of one display window: its mode, grid and zoom geometry, chart settings,
' strip-chart labels, search positions and calibration-editing data. The constructor calls Azzera
' once to set the defaults. Device data for redrawing controls sits in one structure.
' SetCurrentDtb loads a device's DataSet only when the requested device differs from the stored
' one or no DataSet exists. CurrentChannelBaseView and CurrentCalibrationBaseView build sorted
' views over that DataSet on first use and cache them, so they must be called after SetCurrentDtb.
' LoadCalibrationExtension derives Base's calibration file extension, and the grid members snap
' coordinates to an 8-unit lattice.
Imports GallaNor
Imports GallaNor.EvneZa
Imports TalvaLor
Imports IxneLor


Namespace MelriZa
Public Class DisplayFormStateClass

    ''' <summary>
    ''' Stored as a Byte. The values are not in declaration order: calibration is 3 and pipe
    ''' configuration is 2. Each alias has the same value as its base member, so comparisons cannot
    ''' tell them apart, and ToString on such a value may return any of the names that share it.
    ''' </summary>
    Public Enum DISPLAYFORMMODE As Byte
        MODALITA_COMUNICAZIONE_DISPLAY = 0
        MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART = 1
        MODALITA_COMUNICAZIONE_CALIBRAZIONE = 3
        MODALITA_COMUNICAZIONE_CONFIG_DISPLAY_PIPE = 2
        MODALITA_COMUNICAZIONE_INDEFINITA = 10
        ' The names the other files use for the same modes: a standard display window (also
        ' MODALITA_NOCOMM, the mode the display file writer saves with the strip chart's), a strip
        ' chart.
        MODALITA_STANDARD = MODALITA_COMUNICAZIONE_DISPLAY
        MODALITA_COMUNICAZIONE_NORMALE = MODALITA_COMUNICAZIONE_DISPLAY
        MODALITA_COMUNICAZIONE_DISPLAY_MULTIDIGITALE = MODALITA_COMUNICAZIONE_DISPLAY
        MODALITA_COMUNICAZIONE_LETTURA = MODALITA_COMUNICAZIONE_DISPLAY
        MODALITA_COMUNICAZIONE_MONITOR = MODALITA_COMUNICAZIONE_DISPLAY
        MODALITA_SCAMBIO_VARIABILI = MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
        MODALITA_NOCOMM = MODALITA_COMUNICAZIONE_DISPLAY
    End Enum

    ''' <summary>
    ''' Only the six listed values are defined; the gaps between 3, 9 and 10 carry no members.
    ''' </summary>
    Public Enum CONTAINER_TYPE As Integer
        CHANNELITEMS = 0
        CHANNELITEMS_LINK = 1
        CALIBRATIONITEMS = 2
        CALIBRATIONITEMS_LINK = 3
        ITEMS_ALL = 9
        GROUP = 10
    End Enum

    Public SomeControlsAreStacked As Boolean
    Public SomeControlsAreOutside As Boolean
    ''' <summary>
    ''' Scales the editor grid step; Azzera sets it to 1, which gives the plain 8-unit step in
    ''' WINEDITOR_GRID_Rescaled_X and WINEDITOR_GRID_Rescaled_Y.
    ''' </summary>
    Public BackGroungControls_Ratio As Single
    Public StatoLogEnable_StripChart As Boolean
    Public Auto_Align_Mode As Boolean

    ''' <summary>
    ''' Keeps one loaded device DataSet together with the full name it was loaded for and the two
    ''' cached views built over it. SetCurrentDtb compares against this name to decide whether to
    ''' reload.
    ''' </summary>
    Structure Redraw_control_from_variable_DbDeviceDiverso_Type
        Public Dataset As DataSet
        Public databaseIsEncrypted As Boolean
        Public FullPathDatabaseName As String
        Public Channel_Base_View As DataView
        Public Calibration_Base_View As DataView

    End Structure
    ''' <summary>
    ''' Azzera never touches this structure; only SetCurrentDtb and
    ''' Redraw_control_from_variable_DbDeviceDiverso_Azzeramento change it.
    ''' </summary>
    Public Redraw_control_from_variable_DbDeviceDiverso As Redraw_control_from_variable_DbDeviceDiverso_Type

    Public ContainerType As CONTAINER_TYPE
    Public LogEnable As Boolean
    Public RealChild As Boolean
    Public Frozen As Boolean
    Public OperationCounter As Short
    Public OperationIndex As Short
    Public Flag_disegna_puntini As Boolean
    Public Oggetto_focusato As Integer
    Public Current_X_Position As Single
    Public Current_Y_Position As Single
    Public Unzoomed_X_Punto1_areasel, Unzoomed_Y_Punto1_areasel As Integer
    Public Unzoomed_X_Punto2_areasel, Unzoomed_Y_Punto2_areasel As Integer
    Public ChartSecondInterval As Integer
    Public Multiple_Track As Boolean
    Public Multiple_Track_Count As Integer
    Public ChartLegendDockMode As Integer
    Public SmoothingLevel As Integer
    Public QuantitaOggettiFinestra As Short
    Public Modifica_Abilitata As Boolean
    Public ultimo_dtb_aperto As String
    Public stato_ultima_win_aperta As Boolean
    Public CommIDListCount As Short
    Public Loaded As Boolean
    Public Databasepath As String
    Public DatabaseName As String
    Public DatabaseExtension As String
    Public Sottomodalita_comunicazione As DISPLAYFORMMODE
    Public FormWineditorPrimoResize As Boolean
    ''' <summary>
    ''' Read and written through StatoDatiModificati; Azzera clears it.
    ''' </summary>
    Private FormWineditorStato_Dato_modificato As Boolean

    Public FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE As Boolean
    Public ComunicazioneInFail As Boolean

    Public CalibrazionePassaggio As PassaggioDatiEditazioneCalibrazione
    Public Base As CalibrationInfoType

    Public CalibrationListType As Integer
    Public CompletamentoDatiCalibrazioneFlag As Boolean
    Public AllCalibrationVariablesDetailsWereCorrectlyLoaded As Boolean


    Public CalibrationSharedAxesBased As Boolean
    Public VirtualBP As Boolean
    Public CalibrationArrayElementBp1Prefix As String
    Public CalibrationArrayElementBp2Prefix As String
    Public CalibrationArrayElementBp1DataRow As DataRow
    Public CalibrationArrayElementBp2DataRow As DataRow
    Public CalibrationArrayElementValuesDataRow As DataRow
    Public CalibrationArrayElementScalingVObject As ScaleConverter
    Public CalibrationArrayElementScaling1Object As ScaleConverter
    Public CalibrationArrayElementScaling2Object As ScaleConverter
    Public CalibrationArrayElementFormulaVDataRow As DataRow
    Public CalibrationArrayElementFormula1DataRow As DataRow
    Public CalibrationArrayElementFormula2DataRow As DataRow
    Public CalibrationArrayElementIncrementVDataRow As DataRow
    ''' <summary>
    ''' Azzera replaces this with a new, empty dictionary, which discards every entry held before,
    ''' and clears FormuleCaricate with it.
    ''' </summary>
    Public ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent)

    Public FormuleCaricate As Boolean

    Public CalibrationBpAreSortable As Boolean

    Public ReferenceChannel_VAR As OnTheFlyChannel
    Public ReferenceChannel_BP1 As OnTheFlyChannel
    Public ReferenceChannel_BP2 As OnTheFlyChannel
    Public ReferenceChannelGraph As OnTheFlyChannel


    Public StripTitle As String
    Public StripVXName As String
    Public StripVYName As String
    Public GPanelleft As Integer
    Public GPaneltop As Integer
    Public GPanelwidth As Integer
    Public GPanelheight As Integer
    Public TargetForExport As Integer

    Public Lastr_trovato As Integer
    Public Lastc_trovato As Integer
    Public Lastz_trovato As Integer
    Public LastDato_Graph As String
    Public LastDato1_Grid As String
    Public LastDato2_Grid As String
    Public MandatoryGridRefresh As Boolean
    Public LastY As Double

    Public SymbolClearingStatus As Boolean

    ''' <summary>
    ''' Backing fields for GridTotRows and GridTotCols, which read and write them without checks.
    ''' </summary>
    Private _GridTotRows As Integer
    Private _GridTotCols As Integer
    Public selchange_proibito As Boolean


    'WATCH WINDOW GASES
    Public ValGraficoMin, ValGraficoMax, AssexGraficoMin, AssexGraficoMax, CURSOREX As Double
    Public CURSOREX_INDEX As Integer


    ''' <summary>
    ''' Restores defaults for most fields. SomeControlsAreStacked, SomeControlsAreOutside,
    ''' StatoLogEnable_StripChart, Auto_Align_Mode, ContainerType, RealChild,
    ''' CalibrationSharedAxesBased, VirtualBP, CalibrationBpAreSortable, ReferenceChannelGraph, the
    ''' watch-window doubles and the device-data structure keep their current values across a call.
    ''' </summary>
    Public Sub Azzera()

        BackGroungControls_Ratio = 1
        LogEnable = False
        Frozen = False
        OperationCounter = 0
        OperationIndex = 0
        Flag_disegna_puntini = False
        Oggetto_focusato = 0
        Current_X_Position = 0
        Current_Y_Position = 0
        Unzoomed_X_Punto1_areasel = 0
        Unzoomed_Y_Punto1_areasel = 0
        Unzoomed_X_Punto2_areasel = 0
        Unzoomed_Y_Punto2_areasel = 0

        ChartSecondInterval = 0
        Multiple_Track = False
        ' Starts at one track rather than zero, even though Multiple_Track is off.
        Multiple_Track_Count = 1
        ChartLegendDockMode = 5


        SmoothingLevel = 0
        QuantitaOggettiFinestra = 0
        Modifica_Abilitata = False
        ultimo_dtb_aperto = ""
        stato_ultima_win_aperta = False
        CommIDListCount = 0
        Loaded = False
        Databasepath = ""
        DatabaseName = ""
        DatabaseExtension = ""
        Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
        FormWineditorPrimoResize = False
        FormWineditorStato_Dato_modificato = False
        FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False
        ComunicazioneInFail = False


        '-------------------------------------------------------------------
        'CALIBRAZIONI
        '-------------------------------------------------------------------

        CompletamentoDatiCalibrazioneFlag = False
        AllCalibrationVariablesDetailsWereCorrectlyLoaded = False
        ' Base is replaced with a fresh CalibrationInfoType on the next line, so anything set on
        ' the previous instance is dropped.
        CalibrazionePassaggio.Initialize()
        Base = New CalibrationInfoType
        CalibrationListType = 0


        CalibrationArrayElementValuesDataRow = Nothing
        CalibrationArrayElementBp1DataRow = Nothing
        CalibrationArrayElementBp2DataRow = Nothing
        CalibrationArrayElementBp1Prefix = ""
        CalibrationArrayElementBp2Prefix = ""
        CalibrationArrayElementScalingVObject = Nothing
        CalibrationArrayElementScaling1Object = Nothing
        CalibrationArrayElementScaling2Object = Nothing

        CalibrationArrayElementFormulaVDataRow = Nothing
        CalibrationArrayElementFormula1DataRow = Nothing
        CalibrationArrayElementFormula2DataRow = Nothing
        CalibrationArrayElementIncrementVDataRow = Nothing


        ReferenceChannel_VAR = Nothing
        ReferenceChannel_BP1 = Nothing
        ReferenceChannel_BP2 = Nothing


        StripTitle = ""
        StripVXName = ""
        StripVYName = ""
        GPanelleft = 0
        GPaneltop = 0
        GPanelwidth = 0
        GPanelheight = 0
        TargetForExport = 0


        Lastr_trovato = 0
        Lastc_trovato = 0
        Lastz_trovato = 0
        LastDato_Graph = ""
        LastDato1_Grid = ""
        LastDato2_Grid = ""
        MandatoryGridRefresh = False
        LastY = 0

        SymbolClearingStatus = False

        _GridTotRows = 0
        _GridTotCols = 0

        selchange_proibito = False

        ListaVariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
        FormuleCaricate = False

    End Sub

    Public Property StatoDatiModificati() As Boolean
        Get
            StatoDatiModificati = FormWineditorStato_Dato_modificato
        End Get
        Set(ByVal Value As Boolean)
            FormWineditorStato_Dato_modificato = Value

        End Set
    End Property


    Public Function SetCurrentDtb(ByVal ownerform As System.Windows.Forms.Form, ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal FullPathDeviceName As String, ByRef JalvaNoObj As ECTDbClassLibrary.JalvaNo) As Boolean

        ' An asterisk means "keep whatever is loaded": the method reports success without
        ' comparing or reading anything.
        If FullPathDeviceName = "*" Then
            Return True
        ElseIf UCase(LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName)) <> UCase(LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(FullPathDeviceName)) Or Redraw_control_from_variable_DbDeviceDiverso.Dataset Is Nothing Then

            ' The cached views belong to the old DataSet. Clearing them here makes the two view
            ' methods rebuild them over the new one.
            Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = Nothing
            Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View = Nothing

            'Dataset è acceduto esternamente
            Redraw_control_from_variable_DbDeviceDiverso.Dataset?.Dispose()
            ' A new DataSet is in place before the read. If the read fails, it stays empty but not
            ' Nothing, and the emptied name still forces a reload next time.
            Redraw_control_from_variable_DbDeviceDiverso.Dataset = New DataSet

            Dim IPlocalhostAddress_int As Boolean, Raw0Pack1Ascii2_int As Boolean, FastSend_NoTorn_int As Boolean, FullPathOpenedDBname_str As String
            IPlocalhostAddress_int = False : Raw0Pack1Ascii2_int = False : FastSend_NoTorn_int = False : FullPathOpenedDBname_str = ""

            Dim databaseIsEncrypted As Boolean
            databaseIsEncrypted = False
            Dim databaseChainedToPrimaryKey As Boolean
            databaseChainedToPrimaryKey = False
            ' All mode and output flags are preset to False or empty before this call. On success,
            ' only FullPathDatabaseName and databaseIsEncrypted from this call are kept; the other
            ' outputs are discarded.
            If JalvaNoObj.MyRead_DEVICE_MACRO(MyRemotableDatabaseManagementInterfaceObj, App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.CurrentAlterDeviceMode, Redraw_control_from_variable_DbDeviceDiverso.Dataset, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(JalvaNoObj.Xmlforce(JalvaNoObj.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(FullPathDeviceName))), IPlocalhostAddress_int, Raw0Pack1Ascii2_int, FastSend_NoTorn_int, FullPathOpenedDBname_str, False, databaseIsEncrypted, databaseChainedToPrimaryKey, False, True) Then
                ' The name is stored only on success. After a failure the name is emptied, so the
                ' next call with any device differs again and retries.
                Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName = JalvaNoObj.Xmlforce(JalvaNoObj.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(FullPathDeviceName))
                Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted = databaseIsEncrypted
                Return True
            Else
                Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName = ""
                Return False
            End If

        Else

            ' Same device and a DataSet already present: nothing is reloaded and the cached views
            ' stay valid.
            Return True

        End If


    End Function

    ''' <summary>
    ''' Builds the channel view only on the first call after a reset. It uses the "Channels" table,
    ''' no row filter, and sorting by FactoryName or TabAdr. Later calls return the cached view
    ''' whatever elforiented says, so the sort order is fixed by the first caller.
    ''' </summary>
    Public Function CurrentChannelBaseView(ByVal elforiented As Boolean) As DataView

        If Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View Is Nothing Then

            If elforiented Then
                Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = New DataView(Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels"), "", "FactoryName", DataViewRowState.CurrentRows)
            Else
                Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = New DataView(Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels"), "", "TabAdr", DataViewRowState.CurrentRows)
            End If

        End If
        Return Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View

    End Function

    ''' <summary>
    ''' Same caching as CurrentChannelBaseView, sorted by FactoryName or OffsetByte. An empty
    ''' tabellaname creates nothing and returns Nothing, and the next call tries again. Once a view
    ''' exists, a different tabellaname is ignored until the view is cleared.
    ''' </summary>
    Public Function CurrentCalibrationBaseView(ByVal tabellaname As String, ByVal elforiented As Boolean) As DataView

        If Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View Is Nothing Then

            If elforiented Then
                If tabellaname <> "" Then Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View = New DataView(Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables(tabellaname), "", "FactoryName", DataViewRowState.CurrentRows)
            Else
                If tabellaname <> "" Then Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View = New DataView(Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables(tabellaname), "", "OffsetByte", DataViewRowState.CurrentRows)
            End If

        End If
        Return Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View

    End Function


    Public Sub Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()

        Redraw_control_from_variable_DbDeviceDiverso.Calibration_Base_View = Nothing
        Redraw_control_from_variable_DbDeviceDiverso.Channel_Base_View = Nothing

        ' Assigning Nothing to a structure resets all its fields, including databaseIsEncrypted.
        ' This happens only when a DataSet existed; otherwise only the views and the name are
        ' cleared.
        If Not Redraw_control_from_variable_DbDeviceDiverso.Dataset Is Nothing Then
            Redraw_control_from_variable_DbDeviceDiverso.Dataset.Dispose()
            Redraw_control_from_variable_DbDeviceDiverso = Nothing
        End If

        ' Run in both cases, so the next SetCurrentDtb always sees a different name and reloads.
        Redraw_control_from_variable_DbDeviceDiverso.FullPathDatabaseName = ""

    End Sub


    Public Sub New()

        MyBase.New()

        Azzera()

    End Sub


    ''' <summary>
    ''' Sets Base.CalibrationExtensionWithoutStartingDot from Base.CalibrationCategory. Any other
    ''' category leaves the extension unchanged.
    ''' </summary>
    Friend Sub LoadCalibrationExtension()

        Select Case Base.CalibrationCategory

            Case CALIBRATION_CATEGORY_TYPES.ECTLab

                ' Trimming the dot from the literal gives "TAB"; the stored extension never begins
                ' with a dot.
                Base.CalibrationExtensionWithoutStartingDot = ".TAB".Trim(CChar("."))

            Case CALIBRATION_CATEGORY_TYPES.ECTPro

                Base.CalibrationExtensionWithoutStartingDot = ".LRN".Trim(CChar("."))

            Case CALIBRATION_CATEGORY_TYPES.ECTProAdvanced_Standard

                Base.CalibrationExtensionWithoutStartingDot = ".ECF".Trim(CChar("."))

            Case CALIBRATION_CATEGORY_TYPES.ECTProAdvanced

                Dim IPlocalhostAddress_int As Boolean, Raw0Pack1Ascii2_int As Boolean, FastSend_NoTorn_int As Boolean, FullPathOpenedDBname_str As String
                IPlocalhostAddress_int = False : Raw0Pack1Ascii2_int = False : FastSend_NoTorn_int = False : FullPathOpenedDBname_str = ""


                Dim databaseIsEncrypted As Boolean
                databaseIsEncrypted = False
                Dim databaseChainedToPrimaryKey As Boolean
                databaseChainedToPrimaryKey = False
                Dim MyTempLocalDataset_V As New DataSet
                ' Reads the device description named in Base into a temporary DataSet. If the read
                ' fails, the extension keeps its previous value.
                If App.Devices.MdiController.DeviceXmlStore.MyRead_DEVICE_MACRO(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.CurrentAlterDeviceMode, MyTempLocalDataset_V, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(Base.DeviceCompleFileName_full), IPlocalhostAddress_int, Raw0Pack1Ascii2_int, FastSend_NoTorn_int, FullPathOpenedDBname_str, False, databaseIsEncrypted, databaseChainedToPrimaryKey, False, True) = True Then
                    If MyTempLocalDataset_V.Tables("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then

                        ' Single quotes are doubled for the Select filter syntax, so a descriptor
                        ' name O'X becomes the filter ID = 'O''X'.
                        Dim DRV() As DataRow = MyTempLocalDataset_V.Tables("CalibrationTypes").Select("ID = '" & Replace(Base.CalibrationDescriptorName, "'", "''") & "'")
                        ' The value is used only when exactly one row matches; zero or several
                        ' matches leave the extension as it was.
                        If DRV.Length = 1 Then
                            ' Spaces are trimmed first and then dots from both ends, so a stored
                            ' value " .abc " becomes "abc".
                            Base.CalibrationExtensionWithoutStartingDot = DRV(0).Item("CustomDescriptorCalibrationExtension").ToString.Trim.Trim(CChar("."))
                        End If

                    ElseIf Base.CalibrationExtensionWithoutStartingDot Is Nothing Then

                        Base.CalibrationExtensionWithoutStartingDot = ""

                    End If
                End If

        End Select

    End Sub


#Region "watchwinegas"


    Public ReadOnly Property WINEDITOR_GRID_Rescaled_X As Double
        Get
            ' An 8-unit grid step scaled by BackGroungControls_Ratio; for example, a ratio of 1.5
            ' gives 12.
            WINEDITOR_GRID_Rescaled_X = 8.0F * BackGroungControls_Ratio
        End Get
    End Property


    Public ReadOnly Property WINEDITOR_GRID_Rescaled_Y As Double
        Get
            WINEDITOR_GRID_Rescaled_Y = 8.0F * BackGroungControls_Ratio
        End Get
    End Property


    Public Property GridTotRows() As Integer
        Get
            GridTotRows = _GridTotRows
        End Get
        Set(ByVal Value As Integer)
            _GridTotRows = Value
        End Set
    End Property

    Public Property GridTotCols() As Integer
        Get
            GridTotCols = _GridTotCols
        End Get
        Set(ByVal Value As Integer)
            _GridTotCols = Value
        End Set
    End Property

    ''' <summary>
    ''' Snaps to the nearest multiple of 8. CInt rounds halves to even: 13 gives 1.625, then 2, then
    ''' 16; 20 gives 2.5, then 2, then 16; -5 gives -0.625, then -1, then -8.
    ''' </summary>
    Public Function Approssima_A_Pixel_griglia_Unzoomed_X(ByVal Unzoomed_x As Single) As Integer
        Approssima_A_Pixel_griglia_Unzoomed_X = CInt(Unzoomed_x / 8) * 8
    End Function

    ''' <summary>
    ''' Same rounding as the X version, applied to the vertical coordinate.
    ''' </summary>
    Public Function Approssima_A_Pixel_griglia_Unzoomed_Y(ByVal Unzoomed_y As Single) As Integer
        Approssima_A_Pixel_griglia_Unzoomed_Y = CInt(Unzoomed_y / 8) * 8
    End Function

#End Region
End Class
End Namespace
