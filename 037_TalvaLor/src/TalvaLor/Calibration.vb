' Holds the state of one calibration editing session, mostly as public fields, plus a few
' properties and setup methods. The constructor picks a communication object, stores the database
' and remote interfaces, fills two menu data sets through CaricaFileMenu, and then calls
' Initialize to give the arrays, lists, dictionaries and descriptor strings their starting sizes
' and values. The device path setters work out an upper-case key through JalvaNoObj, so JalvaNoObj
' must be set before either path is assigned. Close releases the node list entries and both data
' sets. Filtered_Gestione_MsgBox either answers a message box from its style flags alone or shows
' it through Gestione_MsgBox while _isDialogOpen is raised.
#Region "import"

Imports System.Windows.Forms
Imports GallaNor
Imports GallaNor.EvneZa
Imports LandaVik.LorneNex
Imports IxneLor.Dialogs
Imports BRISATIXCommLibrary.BRISATIXCommunicationModule
Imports Microsoft.VisualBasic.FileIO
Imports DevComponents.DotNetBar
Imports LandaVik.BRISATIXSequenceLibrary
Imports GallaNor.CalibrationDescriptor

#End Region


Namespace TalvaLor

Partial Public Class Calibration
    ''' <summary>
    ''' Declared WithEvents so that Handles clauses anywhere in this partial class can respond to
    ''' its events.
    ''' </summary>
    Private WithEvents EvaluatorTest As New Evaluator
    Private _remoteDeviceManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Private _remotable32Agent As Remotable32AgentInterface.IRemotable32AgentInterface
    Public JalvaNoObj As BRISATIXDbClassLibrary.JalvaNo
#Region "Properties"
    ''' <summary>
    ''' _communication is ReadOnly and is set only in the constructor, so this property returns the
    ''' same object for the whole lifetime of the instance.
    ''' </summary>
    Public ReadOnly Property ECTCommObj As BRISATIXCommLibrary.SyneBex
        Get
            Return _communication
        End Get
    End Property

    ''' <summary>
    ''' Reads the same _descriptorCategory field that the write-only property below sets, so reading
    ''' and writing the category go through two separate members.
    ''' </summary>
    Public ReadOnly Property Requested_Calibration_Category As SoftwareCategory
        Get
            Return _descriptorCategory
        End Get
    End Property

    Public WriteOnly Property Requested_Calibration_Category_assignment As SoftwareCategory
        Set(value As SoftwareCategory)
            _descriptorCategory = value
        End Set
    End Property

    Public Property Device_della_calibrazione_fullPathDeviceName As String
        Get
            Return _calibrationDeviceFullPathName
        End Get
        Set(value As String)
            _calibrationDeviceFullPathName = value
            ' Setting the path also recomputes the key, so the path and the key always change
            ' together. JalvaNoObj must be assigned before this setter runs.
            _calibrationDeviceKey = JalvaNoObj.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(value)
        End Set
    End Property

    ''' <summary>
    ''' The setter already stored this key in upper case, so ToUpper does not change it here; before
    ''' any path is set, the property returns the initial empty string.
    ''' </summary>
    Public ReadOnly Property Device_selezionato_DeviceKey As String
        Get
            Return _selectedDeviceKey.ToUpper()
        End Get
    End Property

    ''' <summary>
    ''' Unlike the selected-device key, this key is stored as the lookup returns it and is
    ''' upper-cased only when read, so both key properties return upper case.
    ''' </summary>
    Public ReadOnly Property Device_della_calibrazione_DeviceKey As String
        Get
            Return _calibrationDeviceKey.ToUpper()
        End Get
    End Property

    Public Property Device_selezionato_fullPathDeviceName As String
        Get
            Return _selectedDeviceFullPathName
        End Get
        Set(value As String)
            _selectedDeviceFullPathName = value
            ' The key is upper-cased when stored, and the path and key are replaced together in
            ' this setter.
            _selectedDeviceKey = JalvaNoObj.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(value).ToUpper()
        End Set
    End Property

    Public Property GridTotRows As Integer
        Get
            Return _gridTotRowsValue
        End Get
        Set(value As Integer)
            _gridTotRowsValue = value
        End Set
    End Property

    Public Property GridTotCols As Integer
        Get
            Return _gridTotColsValue
        End Get
        Set(value As Integer)
            _gridTotColsValue = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Stays Unknown until the constructor replaces it with the value passed in.
    ''' </summary>
    Dim _alterDeviceType As AlterDeviceEnum = AlterDeviceEnum.Unknown
    Dim _deviceNames As List(Of String)

    ''' <summary>
    ''' Holds the selected language number, which the constructor also uses to build _languageCode.
    ''' </summary>
    Dim _displayColumnIndex As Integer
    Dim _languageCode As String

    Dim _languageDataSet As DataSet
    Dim _dictionaryDataSet As DataSet

    ''' <summary>
    ''' True while Gestione_MsgBox is showing a box; Filtered_Gestione_MsgBox saves the previous
    ''' value and restores it afterwards, so a nested call does not clear the outer call's flag.
    ''' </summary>
    Dim _isDialogOpen As Boolean

    Public Dati3d As TypeDati3d
    Public extern_animation_referenceOK As Boolean
    Public animation_is_active As Boolean
    Public animation_is_available As Boolean
    Public IndiceOggettoLim As Integer()
    Public limiticalcolati As Double()
    Public OGGETTI_ARRAY As OggettoDescrittoreClassFromDatabase()
    Public GRUPPI_ARRAY As GRUPPO_TIPO()
    Public Calibration_0based_Array As Byte()
    Public historys As CalibrationHistoryClass()
    Public FactoryNameDictionary As Dictionary(Of String, Integer)
    Public DisplayIdentifierDictionary As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Starts as an empty array rather than Nothing; Initialize resizes it back to empty.
    ''' </summary>
    Public StepChangedBufferInfo As ModifiedByteInfo() = New ModifiedByteInfo() {}
    Public numero_variabili_in_albero As Integer
    Public GruppiVisibili As Boolean
    Public OggettiDelGruppoVisibili As Boolean
    Public Vettoreflag As Boolean
    Public VisualizzazioneGrid As Boolean
    Public Visualizzazione2d As Boolean
    Public Visualizzazione3d As Boolean
    Public BasicCalibrationInfo As CalibrationInfoType
    Public oggetto_NomeEData As New OggettoDescrittoreClassFromDatabase
    Public HaOggettoNomeEdata As Boolean
    Public Notes As String
    Public ListaInfoCalibrazioniMainInBase0 As List(Of CalibrationInfo)
    Public ListaInfoCalibrazioniSetupInBase0 As List(Of CalibrationInfo)
    Public ListaInfoCalibrazioniLearnInBase0 As List(Of CalibrationInfo)
    Public ListaInfoCalibrazioniCustomInBase0 As List(Of CalibrationInfo)
    Public FormLoaded As Boolean
    Public Sottomodalita_comunicazione As Short
    Public FormWineditorPrimoResize As Boolean
    Public StatoDatiModificati As Boolean
    Public FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE As Boolean
    Public NewToBeSaved As Boolean
    Public richiesta_esplicita_di_caricamento As Boolean
    Public CanaliAnimazioni As BRISATIXCommLibrary.CtrlWinClass()
    Public CalibrationEditingGUID As String
    Public descriptorType As Byte
    Public descriptorName As String
    Public descriptorNotes As String
    Public descriptorSection As String
    Public descriptorCustomCalibrationExtensionWithStartingDot As String
    Public IllegalNameAndDateField As Boolean
    Public NomeInCalibrazione As String
    Public DataInCalibrazione As String
    Public OraInCalibrazione As String
    Public CalibrazioneCaricata As Boolean
    Public AlberoDescrittoreCaricato As Boolean
    Public ComunicazioneInizializzata As Boolean
    Public file_tabella As String
    Public ProgressiveMemoryMapCalibration1BasedIndex As Integer
    Private _selectedDeviceFullPathName As String = ""
    Private _selectedDeviceKey As String = ""
    Public device_selezionato_nomeELF As String = ""
    Public device_selezionato_descrizione_IDSymbol As String = ""
    Public device_selezionato_data As Date
    Public device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica As String = ""
    Private _calibrationDeviceFullPathName As String = ""
    Private _calibrationDeviceKey As String = ""
    Public device_della_calibrazione_signatureValue As String = ""
    Public MapInfoVisible As Boolean
    Public MapNameVisible As Boolean
    Public GroupsVisible As Boolean
    Public currentGroup As Integer
    Public default_Calibration_Category As SoftwareCategory
    Private _descriptorCategory As SoftwareCategory
    Public memorySize As Long
    Public num_gruppi As Integer
    Public num_oggetti As Integer
    Public DIRTROVATA_EDITOR As String
    Public GiaLettaTutta As Boolean
    Public sto_organizzando_INTERFACCIA_EDITOR As Boolean
    Public aggiornamento_lista_tabelle_in_corso As Boolean
    Private _gridTotRowsValue As Integer
    Private _gridTotColsValue As Integer
    Public indice_oggetto As Integer
    Public MEMO_indice_oggetto_modificato As Integer
    Public selchange_proibito As Boolean
    Public tabella_modificata_var As Boolean
    Public Dentro_Grid_EnterCell As Boolean
    Public CategoryAndExtCalibration1BasedArray As String()
    Public indice_ultimo_oggetto_selezionato As Integer
    Public insert_delete_bp As Boolean
    Public BPModificabileNelVettoreCorrente As Boolean
    Public BPsInFaseEditazione As Boolean
    Public StripTitle As String
    Public StripVXName As String
    Public StripVYName As String
    Public GPanelleft As Integer
    Public GPaneltop As Integer
    Public GPanelwidth As Integer
    Public GPanelheight As Integer
    Public TargetForExport As Integer
    Public LastBp2_trovato As Integer
    Public LastBp1_trovato As Integer
    Public Lastz_trovato As Integer
    Public LastDatoX_Graph As String()
    Public LastDatoX_Grid As String()
    Public MandatoryGridRefresh As Boolean
    Public LastY As Double
    Public SymbolClearingStatus As Boolean
    Public EditBpValue As Double
    Public EditBpValue_INDEX As Integer
    Public ValGraficoMin As Double
    Public ValGraficoMax As Double
    Public AssexGraficoMin As Double
    Public AssexGraficoMax As Double
    Public ChartVar_animated_pre_Bp1_BP As Integer
    Public ChartVar_animated_pre_Bp2_BP As Integer
    Public ChartVar_animated_pre_Bp1_BP_Val As Double
    Public ChartVar_animated_pre_Bp2_BP_Val As Double
    Public ChartVar_animated_pre_Bp1_Val As Double
    Public ChartVar_animated_pre_Bp2_Val As Double
    Public ChartVar_ValidAnimationPoint As Boolean
    Public ChartVar_animated_x_BP As Integer
    Public ChartVar_animated_y_BP As Integer
    Public ChartVar_animated_x_BP_Val As Double
    Public ChartVar_animated_y_BP_Val As Double
    Public ChartVar_animated_x_Val As Double
    Public ChartVar_animated_y_Val As Double
    Public ChartVar_bp1_corrente As Integer
    Public ChartVar_bp2_corrente As Integer
    Public ChartVar_animated_2D_BP As Integer
    Public ChartVar_animated_2D_BP_Val As Double
    Public ChartVar_animated_2D_Val As Double
    Public ChartVar_bp_2D_corrente As Integer
    Public finestra_confronto As Integer
    Public CompareMode_DISPLAYID_Possibile As Boolean
    Public CompareMode_NAME_Possibile As Boolean
    Public CompareMode_ING_Possibile As Boolean
    Public CompareMode_Class As Integer
    Public memberCompareMode As Integer
    Public confronto_svalidato As Boolean
    Public ReferenceCalibrationType As Boolean
    Public ReferenceCalibrationLoaded As Boolean
    Public ReferenceCalibrationIndex As Integer
    Public SessionDataLocalCopy As PassaggioDatiEditazioneCalibrazione
    ''' <summary>
    ''' The three ReadOnly fields here can be assigned only in the constructor.
    ''' </summary>
    Private ReadOnly _debugFile As Boolean
    Private _serverNodeList As List(Of BRISATIXCommLibrary.IxraDex)
    Private ReadOnly _communication As BRISATIXCommLibrary.SyneBex
    Public CalibJalvaNoObj As BRISATIXDbClassLibrary.JalvaNo

    Public Parola_richiesta As Boolean
    ''' <summary>
    ''' Descrittori con id differenti dal set base
    ''' </summary>
    ''' <remarks></remarks>
    Public DescriptorList As List(Of String)

    ''' <summary>
    ''' nomi base dei device, compende i device multiidentificati
    ''' </summary>
    ''' <param name="IN_selected_Language"></param>
    ''' <param name="IN_BRISATIXCommObj"></param>
    ''' <param name="in_debugfile"></param>
    ''' <param name="IN_JalvaNoObj"></param>
    ''' <param name="IN_MyRemotableDatabaseManagementInterfaceObj"></param>
    ''' <param name="IN_MyRemotable32AgentInterfaceObj"></param>
    ''' <param name="IN_MyAlterParameter"></param>
    ''' <param name="IN_myLines"></param>
    ''' <remarks></remarks>
    Public Sub New(IN_selected_Language As Integer,
                   ByVal IN_BRISATIXCommObj As BRISATIXCommLibrary.SyneBex,
                   ByVal in_debugfile As Boolean,
                   ByVal IN_JalvaNoObj As BRISATIXDbClassLibrary.JalvaNo,
                   IN_MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, IN_MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface,
                   ByVal IN_MyAlterParameter As AlterDeviceEnum, ByVal IN_myLines As List(Of String))
        ' The language number becomes both the display column index and the basis for the language
        ' code.
        _displayColumnIndex = IN_selected_Language
        ' Str puts a leading space in front of a non-negative number where the sign would go, and
        ' Trim removes it: language 3 gives " 3", then "3", then "L3".
        _languageCode = "L" + Trim(Str(_displayColumnIndex))
        _debugFile = in_debugfile
        ' Without a passed communication object, the list of nodes from GetIps is kept and its
        ' first entry supplies the object, so that list must contain at least one entry; otherwise
        ' index 0 raises ArgumentOutOfRangeException.
        If IN_BRISATIXCommObj Is Nothing Then
            _serverNodeList = BRISATIXCommLibrary.ECTCommunicationModule.GetIps(_debugFile)
            _communication = _serverNodeList(0).ECTCommObj
        Else
            ' An empty list leaves Close with nothing to dispose, so Close never disposes the
            ' caller's communication object.
            _serverNodeList = New List(Of BRISATIXCommLibrary.IxraDex)
            _communication = IN_BRISATIXCommObj
        End If
        ' Assigned before any device path property can be set, because those setters call
        ' JalvaNoObj to work out the device key.
        JalvaNoObj = IN_JalvaNoObj
        _remoteDeviceManager = IN_MyRemotableDatabaseManagementInterfaceObj
        _remotable32Agent = IN_MyRemotable32AgentInterfaceObj
        _alterDeviceType = IN_MyAlterParameter
        _deviceNames = IN_myLines
        ' ipotesi di lista descrittori non undef
        ' valori variano da 1 al max su un numero illimitato
        DescriptorList = New List(Of String)
        ' Both data sets are created before CaricaFileMenu fills them, and Close disposes them.
        _languageDataSet = New DataSet
        _dictionaryDataSet = New DataSet
        CaricaFileMenu("DalmeTra", _languageDataSet)
        CaricaFileMenu("ECTCommon", _dictionaryDataSet)
        ' Runs last, so every array and collection exists once construction returns.
        Initialize()
    End Sub

    ''' <summary>
    ''' Gives the editing state its starting values, and can be called again to reset it; it leaves
    ''' the communication object, the remote interfaces, the device names and keys, and the Learn
    ''' and Custom calibration lists as they are.
    ''' </summary>
    Public Sub Initialize()

        Parola_richiesta = True

        ' ReDim with an upper bound of 30 creates 31 elements, indices 0 to 30.
        ReDim IndiceOggettoLim(30)
        ReDim limiticalcolati(30)

        ' An upper bound of 0 leaves each of these arrays with one element, not zero elements.
        ReDim OGGETTI_ARRAY(0)
        ReDim GRUPPI_ARRAY(0)
        ReDim Calibration_0based_Array(0)

        ' Array.Resize to length 0 produces an empty array even when historys is still Nothing.
        Array.Resize(historys, 0)

        BasicCalibrationInfo = New CalibrationInfoType

        ' Three channel objects, at indices 0, 1 and 2, each created new.
        ReDim CanaliAnimazioni(2)
        CanaliAnimazioni(0) = New BRISATIXCommLibrary.CtrlWinClass
        CanaliAnimazioni(1) = New BRISATIXCommLibrary.CtrlWinClass
        CanaliAnimazioni(2) = New BRISATIXCommLibrary.CtrlWinClass

        ' Only the Main and Setup lists are recreated here.
        ListaInfoCalibrazioniMainInBase0 = New List(Of CalibrationInfo)
        ListaInfoCalibrazioniSetupInBase0 = New List(Of CalibrationInfo)

        ' -1 lies below every valid zero-based index, like ReferenceCalibrationIndex further down.
        currentGroup = -1

        ' Upper bound 2 gives three string slots per array, all Nothing until assigned.
        ReDim LastDatoX_Graph(2)
        ReDim LastDatoX_Grid(2)

        ReferenceCalibrationLoaded = False
        ReferenceCalibrationIndex = -1
        ReferenceCalibrationType = False
        SessionDataLocalCopy.Initialize()

        Array.Resize(StepChangedBufferInfo, 0)
        FactoryNameDictionary = New Dictionary(Of String, Integer)
        DisplayIdentifierDictionary = New Dictionary(Of String, Integer)
        ' Replaces the object created by the field initializer, so a second call to Initialize
        ' also starts with a fresh object.
        oggetto_NomeEData = New OggettoDescrittoreClassFromDatabase

        descriptorName = ""
        descriptorNotes = ""
        descriptorSection = ""
        descriptorCustomCalibrationExtensionWithStartingDot = ""
    End Sub

    ''' <summary>
    ''' Disposes only the nodes that the constructor got from GetIps, then both menu data sets.
    ''' </summary>
    Public Sub Close()
        For Each item In _serverNodeList
            item.Dispose()
        Next
        _languageDataSet.Dispose()
        _dictionaryDataSet.Dispose()
    End Sub

    ''' <summary>
    ''' Stays 0 until SetMaxOnLineEditorEnabledCalibrationCount is called.
    ''' </summary>
    Private _maxOnLineEditorCount As Integer

    ''' <summary>
    ''' torna il numero massimo di calibrazioni OE contemporaneamente attive
    ''' </summary>
    ''' <returns></returns>
    Public Function GetMaxOnLineEditorEnabledCalibrationCount() As Integer
        Return _maxOnLineEditorCount
    End Function

    ''' <summary>
    ''' imposta il numero massimo di calibrazioni OE contemporaneamente attive
    ''' </summary>
    ''' <param name="numero"></param>
    Public Sub SetMaxOnLineEditorEnabledCalibrationCount(numero As Integer)
        _maxOnLineEditorCount = numero
        ' The array gets an upper bound equal to the count, so it can be used with 1-based
        ' indices; a count of 4 gives indices 0 to 4. Preserve keeps the existing entries up to
        ' the new bound, and it creates the array if the array is still Nothing.
        ReDim Preserve CategoryAndExtCalibration1BasedArray(_maxOnLineEditorCount)
    End Sub

    ''' <summary>
    ''' When silent_mode is True, the answer comes from the default button in MyStyle and no box is
    ''' shown; any combination that no branch below handles falls through to showing the box.
    ''' </summary>
    Public Function Filtered_Gestione_MsgBox(silent_mode As Boolean, owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, LinguaSel As String, MyStyle As MsgBoxStyle, ID As Short, ParamArray Arg As String()) As MsgBoxResult
        If silent_mode Then
            ' vbOKCancel, vbAbortRetryIgnore and vbYesNo are 1, 2 and 4, so the mask is 7 and
            ' keeps only the button-group bits. For example, vbYesNo Or vbDefaultButton2 is 260,
            ' which gives buttons = 4.
            Dim buttons As Integer = Convert.ToInt32(MyStyle) And (Convert.ToInt32(vbOKCancel) Or Convert.ToInt32(vbAbortRetryIgnore) Or Convert.ToInt32(vbYesNo))
            ' The mask is 256 Or 512 = 768; vbDefaultButton1 is 0, so a result of 0 means the
            ' first button is the default.
            Dim defaultButton As Integer = Convert.ToInt32(MyStyle) And (Convert.ToInt32(vbDefaultButton2) Or Convert.ToInt32(vbDefaultButton3))
            ' An OK-only box always answers Ok.
            If buttons = Convert.ToInt32(vbOKOnly) Then
                Return MsgBoxResult.Ok
            ElseIf buttons = Convert.ToInt32(vbOKCancel) Then
                ' Any default other than the first button, including vbDefaultButton3, gives
                ' Cancel.
                If defaultButton = Convert.ToInt32(vbDefaultButton1) Then
                    Return MsgBoxResult.Ok
                Else
                    Return MsgBoxResult.Cancel
                End If


            ElseIf buttons = Convert.ToInt32(vbAbortRetryIgnore) Then
                If defaultButton = Convert.ToInt32(vbDefaultButton1) Then
                    Return MsgBoxResult.Abort
                ElseIf (Convert.ToInt32(MyStyle) And Convert.ToInt32(vbDefaultButton2)) = Convert.ToInt32(vbDefaultButton2) Then
                    Return MsgBoxResult.Retry
                ElseIf (Convert.ToInt32(MyStyle) And Convert.ToInt32(vbDefaultButton3)) = Convert.ToInt32(vbDefaultButton3) Then
                    Return MsgBoxResult.Ignore
                End If

            ElseIf buttons = Convert.ToInt32(vbYesNoCancel) Then
                ' For style 3 with vbDefaultButton2 (259), the default mask gives 256 and the
                ' answer is No.
                If defaultButton = Convert.ToInt32(vbDefaultButton1) Then
                    Return MsgBoxResult.Yes
                ElseIf (Convert.ToInt32(MyStyle) And Convert.ToInt32(vbDefaultButton2)) = Convert.ToInt32(vbDefaultButton2) Then
                    Return MsgBoxResult.No
                ElseIf (Convert.ToInt32(MyStyle) And Convert.ToInt32(vbDefaultButton3)) = Convert.ToInt32(vbDefaultButton3) Then
                    Return MsgBoxResult.Cancel
                End If

            ElseIf buttons = Convert.ToInt32(vbYesNo) Then
                ' vbDefaultButton3 matches neither branch for this two-button style, so execution
                ' continues to show the real box.
                If defaultButton = Convert.ToInt32(vbDefaultButton1) Then
                    Return MsgBoxResult.Yes
                ElseIf (Convert.ToInt32(MyStyle) And Convert.ToInt32(vbDefaultButton2)) = Convert.ToInt32(vbDefaultButton2) Then
                    Return MsgBoxResult.No
                End If

            ElseIf buttons = Convert.ToInt32(vbRetryCancel) Then
                ' As with Yes/No, vbDefaultButton3 matches no branch here and the box is shown.
                If defaultButton = Convert.ToInt32(vbDefaultButton1) Then
                    Return MsgBoxResult.Retry
                ElseIf (Convert.ToInt32(MyStyle) And Convert.ToInt32(vbDefaultButton2)) = Convert.ToInt32(vbDefaultButton2) Then
                    Return MsgBoxResult.Cancel
                End If

            End If
        End If

        ' Saves the current flag so it can be restored after the box closes.
        Dim prev_isDialogOpen As Boolean = _isDialogOpen
        _isDialogOpen = True
        ' The box uses the application title from
        ' ApplicationResources.Host.ProgramInfoSource.Info.Title, and its result is returned by
        ' assigning it to the function name.
        Filtered_Gestione_MsgBox = Gestione_MsgBox(owner, ApplicationResources.Host.ProgramInfoSource.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, MyStyle, ID, Arg)
        _isDialogOpen = prev_isDialogOpen


    End Function

End Class


End Namespace
