Imports EvneZa = GallaNor.EvneZa
Imports Remotable32AgentInterface
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports System.Text.RegularExpressions
Imports GallaNor
Imports System.Drawing

''' <summary>
''' Classe che rappresenta un controllo grafico di visualizzazione sullo schermo
''' </summary>
''' <remarks></remarks>
Public Class CtrlWinClass : Implements ICloneable, IDisposable

    Public Const NO_VALID_VALUE = "NONE" 'F4 value of a control if it is in error
    Protected disposed As Boolean = False
    Public sorted As Boolean
    Public AlignToDB As Boolean

    Public Unzoomed_tmp_alignment_x1, Unzoomed_tmp_alignment_y1 As Int32
    Public Unzoomed_tmp_alignment_x2, Unzoomed_tmp_alignment_y2 As Int32
    Public tmp_alignment_row As Int32
    Public tmp_alignment_column As Int32
    Public Selected As Boolean
    Public unzoomed_dx_vertice_selezione As Integer
    Public unzoomed_dy_vertice_selezione As Integer
    Public ID As Integer
    Public OrdineScritturaPerLogStoreEChart As Integer

    Public MyKeyInCollection As String

    Public windowindex As Int16
    Public tipo As Int16                         '       TIPO CONTROLLO 
    Private _Autorizzato As Boolean

    'NEW VARIABLES
    ''' <summary>Control types (tipo); 6 is the potentiometer.</summary>
    Public Enum Types As Int16
        MisuratorePotenziometro = 6
    End Enum
    ''' <summary>
    ''' Which address and size set of VarSource the conversions use: on-line (True) or off-line; one
    ''' for every control, set by the displays with their connection (as their own on-line flag).
    ''' </summary>
    Public Shared ComLanguage As Boolean
    Public Enum GaugeTypeEnum
        Circular
        Linear
        ' The displays' (027) names.
        CircularGauge = Circular
        Needle = Circular
        LinearGauge = Linear
        GaugeType_Linear = Linear
        Bar = Linear
    End Enum
    ''' <summary>How often a control is read: never, as fast as possible, every given period.</summary>
    Public Enum SamplingTypeEnum As Integer
        DISABLED = -1
        MAXSPEED = 0
        TIMED = 1
    End Enum
    Public Enum GaugeOrientationEnum
        Horizontal
        Vertical
        ' The displays' (027) name of the horizontal gauge, drawn from left to right along the bottom.
        GaugeOrientation_Left_to_right_bottom = Horizontal
    End Enum
    Private STRdbMisBasePuro As String  '   str_PID_Ascii_Dispositivo   
    Private STRdbMisBase__NO_Domanda_Finale_NO_Estensione As String  '   str_PID_Ascii_Dispositivo   
    Private STRdbMisCompleto__Domanda_Finale_e_Estensione As String  '   str_PID_Ascii_Dispositivo   
    Private STRdbMisDescrizione As String  '   str_PID_Ascii_Dispositivo   


    'this is the position of the control in the zoomed screen (GraphicDeviceForm) at ZOOM factor = 1
    Public ControlUnzoomedXPosition As Int32
    Public ControlUnzoomedYPosition As Int32
    Public ControlFont As Font
    Public VarAddressAndSize As New MyVarAddressAndSize
    Public EsponenteBase2NByteMemDumpRiga As Int32
    Public PotSliderOrientation As Int16
    Public CtrlAggiornabile As Boolean
    Public LarghezzaTesto1 As Single                        'Unzoomed larghezza rettangolo leftText
    Public LarghezzaTesto2 As Single                        'Unzoomed larghezza rettangolo rightText
    Public LarghezzaTestoV As Single                        'Unzoomed larghezza rettangolo vertexText
    ''' <summary>
    ''' Saves the data related to a calibration
    ''' </summary>
    ''' <remarks></remarks>
    Public CalibrazionePassaggio As New EvneZa.PassaggioDatiEditazioneCalibrazione
    Public StoreDescriptorName As String        'used to add everything about a store (values/description etc) to collections in IxraDex
    Public StoreToCalibration1Enable As Boolean 'used by potentiometers
    Public StoreMapVisibility As Boolean        'used by potentiometers
    Public PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk As Boolean
    ''' <summary>
    ''' Used by variable to setgraph right pane
    ''' to save for each variable a different graph color
    ''' </summary>
    ''' <remarks></remarks>
    Public GraphColor As Int32
    ''' <summary>
    ''' used by graph calibration to save what we have to see
    ''' </summary>
    ''' <remarks></remarks>
    Public LeftAxisIsVisible As Boolean             'Only the Left Axis should be managed here
    Public RightAxisIsVisible As Boolean 'just for documentation
    Public GraphAutomaticMinimum As Boolean
    Public GraphAutomaticMaximum As Boolean
    ''' <summary>
    ''' Contains the name of the ASAP atatched to the control (i.e. FASTTUNE file without extension)
    ''' </summary>
    ''' <remarks></remarks>
    Public AsapName As String '               'Contains the name of the ASAP atatched to the control (i.e. FASTTUNE file without extension)
    Public AsapIndex As Int16 'the index of the ASAP attached to the control
    ''' <summary>
    ''' This variable is used to store different elements of the DBMIS file. 
    ''' Optionally the ing scalization present in the dbmis is stored in it.
    ''' </summary>
    ''' <remarks></remarks>
    Public DtbTitle() As String   'not used in Custom_TextControl versions
    Public DtbDescription() As String 'not used in Custom_TextControl versions
    Public DtbAuxiliaryText As String 'not used in Custom_TextControl versions
    Public DtbScaling As New ScaleConverter
    Public DtbLimMinimum_ING_scaled As Double   'not used in Custom_TextControl versions
    Public DtbLimMaximum_ING_scaled As Double   'not used in Custom_TextControl versions
    Public DtbELFVarType As Byte 'represents the original Dbmis type of the variable expressed in ECT sw as an enumeration
    Public DtbRepresentationAndControlType As Int32  'not used in Custom_TextControl versions
    Public DtbFormat As String  'not used in Custom_TextControl versions
    Public DtbChannelIndex As Int32 'not used in Custom_TextControl versions
    Public DtbNByte As Int32
    ''' <summary>
    ''' Saves the relation between the value that control contains (value can be wrong because of recalibration or
    ''' because of the use of a different elf) and the value of the databse of the ecu
    ''' </summary>
    ''' <remarks></remarks>
    Public CondizioneRispettoADatabase As Byte   'Viene posta =0 a meno che a seguito di una ricalibrazione non cambi il valore associato alle tabelle
    ''' <summary>
    ''' Used only by Custom Text Control
    ''' </summary>
    ''' <remarks></remarks>
    Public CustomTitle As String
    Public CustomAuxiliaryText As String
    Public CustomTitlePosition As Short
    Public CustomAuxiliaryTextPosition As Short
    ''' <summary>
    ''' If the Key del Control is not like that of the variables how to access it 
    ''' in the calibration archive??? Really we don't care the name. All these 
    ''' value-names can be equal for different controls in the windows
    ''' IN CONCLUSION THIS VARIABLE CAN BE EMPTY OR NOT!!!
    ''' </summary>
    ''' <remarks></remarks>
    Public CustomDescription As String
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'THESE VARIABLES ARE INITIALIZED AFTER THE RECEIPT OF DATA FROM ASAP
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''' <summary>
    ''' Used only by Custom Text Control
    ''' </summary>
    ''' <remarks></remarks>
    Public CustomTitleForeColor As Int32    'Used only in Custom_TextControl versions
    Public CustomTitleBackColor As Int32    'Used only in Custom_TextControl versions
    Public CustomValueBackcolor As Int32    'Used only in Custom_TextControl versions
    Public CustomValueForecolor As Int32    'Used only in Custom_TextControl versions
    Public CustomScaling As New ScaleConverter
    Public Custom_TEXTCONTROL_LimMinimum_ING_scaled As Double
    Public Custom_TEXTCONTROL_LimMaximum_ING_scaled As Double
    Public RepresentationAndControlType As Int32
    Public CustomFormat As String
    Public GaugeType As GaugeTypeEnum = GaugeTypeEnum.Circular
    Public GaugeOrientation As GaugeOrientationEnum = GaugeOrientationEnum.Vertical
    Public GaugeRequestedDivider As Int32 = 0               'Used only in Custom_TextControl versions
    Public GaugeDelay As Double = 0.5               'Used only in Custom_TextControl versions
    Public GaugeMajor As Double = 0               'Used only in Custom_TextControl versions
    Public Gauge_AllowUserChange As Boolean = False
    Public UMisEn As Byte
    Public PotLimMaxCustom_NOT_scaled As ULong
    Public PotLimMinCustom_NOT_scaled As ULong
    Public PotMinStrutturale_ING_scaled As Double   'Contains the ING text string that represent the minimum value of the potentiometer (After the introduction of the store map).
    Public PotMaxStrutturale_ING_scaled As Double   'Contains the ING text string that represent the maximum value of the potentiometer (After the introduction of the store map).
    Public PotSliderID As Int16  'Contiene l'id degli slider
    Public LedLimMinIng As Double
    Public LedLimMaxIng As Double
    Public LowerBound As Boolean
    Public UpperBound As Boolean
    Public LedColorID As Short 'This variable is typically changed by the InnerLed.cs module, can be reset here, but persists in the inner file.
    Public LedCondition As Boolean
    Public LedOrGaugeOrCustomControlSize As Int32
    Public RedAlertRangesValuesArray As New List(Of ValueRange)
    Public YellowAlertRangesValuesArray As New List(Of ValueRange)
    Public OkRangesValuesArray As New List(Of ValueRange)
    Public AbilitatoAllaComunicazione As Boolean  'Abilita gli scambi CAN (variable or command could be invalid, radiobutton variable etc...)
    Public Valore_ULONG_DaDevice As ULong
    Public Valore_FLOAT_DaDevice As Double
    Private StorageForSmoothing As List(Of Double) 'Contains ING values used for smoothing
    Private _SmoothingLevel As Int32 'Inizialmente è 0
    ''' <summary>
    ''' Moving average of the last SmoothingLevel + 1 values assigned. With SmoothingLevel = 2 and
    ''' values 10, 20, 30, 40 assigned in turn, only 20, 30 and 40 are kept, and the getter returns
    ''' 30. With no value assigned yet it returns 0, not a missing-value marker.
    ''' </summary>
    Public Property Dato_ING_Scaled() As Double

        Get
            Dim sum As Double = 0
            If StorageForSmoothing.Count > 0 Then
                For Each sample As Double In StorageForSmoothing
                    sum += sample
                Next
                Return sum / CDbl(StorageForSmoothing.Count)
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Double)
            StorageForSmoothing.Add(value)
            ' Trimming happens only here. Lowering SmoothingLevel shrinks the window on the next
            ' assignment, and until then the getter still averages the older, longer list.
            While StorageForSmoothing.Count > _SmoothingLevel + 1
                StorageForSmoothing.RemoveAt(0)
            End While
        End Set
    End Property
    Public Property SmoothingLevel() As Int32
        Get
            Return _SmoothingLevel
        End Get
        Set(ByVal value As Int32)
            ' Clamped to 0..10, so the smoothing window holds from 1 sample (no smoothing) up to
            ' 11 samples.
            If value < 0 Then value = 0
            If value > 10 Then value = 10
            _SmoothingLevel = value
        End Set
    End Property

    Public Property Autorizzato() As Boolean
        Get
            Return _Autorizzato
        End Get
        Set(ByVal value As Boolean)
            _Autorizzato = value
        End Set
    End Property

    Public DtbDatoDefaultInBinario_positivo As ULong 'In case an error occours, this default value is displayed. 
    Public DtbPotSpedDefaultSeDisab As Int16  'At the disabling this value is displayed onscreen and sent as well if a distss is registered.
    Public CustomDatoDefaultInBinario_positivo As ULong
    Public CustomPotSpedDefaultSeDisab As Short
    Public DatoHex_Originale As String
    Public DatoHex_Interpretato As String
    Public Rappresentabile As Boolean
    ''' <summary>
    ''' Se il valore nella prossimietànon è leggibile o ha un via che non puà essere usata per leggere la variabile non è leggibile
    ''' </summary>
    ''' <remarks></remarks>
    Public RisultatoUltimaLettura As Boolean
    ''' <summary>
    ''' last absolute time in which the variable associated to the control has been correctly read from the server
    ''' </summary>
    ''' <remarks></remarks>
    Public LatestReadTime As Int64
    ''' <summary>
    ''' last reason by which there is no valid value for the control. If a control has a valid value than this should be set to ECTCommunicationModule.DisplayErrorReason.NOERROR
    ''' </summary>
    ''' <remarks></remarks>
    Public LatestErrorReasonCode As DisplayErrorReason
    Public LetturaContinua As Boolean
    Public DaRefreshareInQuestoGiro As Boolean
    Public CommIdListIndex As Int32   'Individua la lista di variabili o comandi. Fondamentalmente il tipo di comunicazione
    Public LastF4ValorePotComeStringa_ING As String
    Public CorrectionTypeDaDDBReadOnly As Int32 'const it tells us how to interpret ing Data.
    Public BitSequence As String 'Const it contains the bit sequence in case of a variable/command that acts on a bit.
    Public BitIndex As Long
    Public CommandEnabled As Boolean
    Public CommandValue_ON As String
    Public CommandValue_OFF As String
    Public CommandImage_Type As Byte 'Const
    Public CommandShortCutIndex As Int32 'used to store the index of the common shortcut used.
    Public CommandSizeIsDefined As Boolean
    Public CommandSize As Int32
    Public CommandHue As Single
    ''' <summary>
    ''' Achive smooth transition of values from slider to ecu
    ''' </summary>
    ''' <remarks></remarks>
    Public CustomSliderManagement As Boolean = False
    Public SliderEnabled As Boolean = False
    ''' <summary>
    ''' If this variabile is set to FALSE, the control will be disabled in case of communication loss.
    ''' If it is set to TRUE in case of communication loss the control will keep the last valid value
    ''' without disabling.
    ''' </summary>
    ''' <remarks></remarks>
    Public SliderNonAutomaticDisabling As Boolean = False
    '''' <summary>
    '''' You can have a surge in the values transmitted by the CAN segment in case of a previous error or a sudden change in
    '''' the slider. This variable limits the surge. (Percentage)
    '''' </summary>
    '''' <remarks></remarks>
    Public SliderMaximumPercentageChange As Int32 = CONST_DEFAULT_maxchangesteppercentage
    ''' <summary>
    ''' Some times the transition from one value to another can be instantly applied even in
    ''' the case the maximum variation step is applied to limit Can surges.
    ''' In this variable the behaviour of the slider is stored.
    ''' </summary>
    ''' <remarks></remarks>
    Public SliderChangeInstantlyApplied As Boolean = False
    Public LastAssignedSwitchStatus As Byte
    ''' <summary>
    ''' Minimum interval between two samplings
    ''' </summary>
    ''' <remarks></remarks>
    Public MinimumSamplingIntervalInSeconds As Double
    ''' <summary>
    ''' type of sampling
    ''' </summary>
    ''' <remarks></remarks>
    Public SamplingType As SamplingTypes
    'calibration
    ''' <summary>
    ''' This flag is used to re-arrange the calibration array at the startup of the client in the case the number
    ''' of columns is larger than the one used in the last client execution.
    ''' </summary>
    ''' <remarks></remarks>
    Public CalibrationArray_Reset_Layout As Boolean
    ''' <summary>
    ''' In the reset layout, this variable avoids to reset the layout multiple times
    ''' </summary>
    ''' <remarks></remarks>
    Public CalibrationArray_First_Run As Boolean
    ''' <summary>
    '''Contains information about grid visibility in a graph control.
    ''' </summary>
    Public GridIsVisible As Boolean ''Contains information about the grid visibility 
    ''' <summary>
    '''Contains information about the 3D chart visibility
    ''' </summary>
    Public ThreeDChartIsVisible As Boolean
    ''' <summary>
    '''Contains the 3D elevation angle of the 3D chart.
    ''' </summary>
    Public ThreeDChartElevation As Single ''Contains the 3D elevation angle of the 3D chart.
    ''' <summary>
    '''Contains the 3D rotation angle of the 3D chart.
    ''' </summary>

    Public ThreeDChartRotation As Single
    ''' <summary>
    '''Contains information about the trend type 2D chart
    ''' 0 = only one curve, 
    ''' 1 = many curves
    ''' </summary>
    Public TwoDChartType As Int32

    ''' <summary>
    '''Contains information about the trend type 2D chart
    ''' False = many curves
    ''' True = single curve
    ''' </summary>

    Public TwoDChartSingleCurve As Boolean
    ''' <summary>
    '''Contains the 2D chart values
    ''' </summary>
    Public Structure StripChartStruct
        Public offsetd As Double
        Public scaled As Double
    End Structure
    Public StripChartValues As StripChartStruct ''?To be reported.
    Public Structure ValueRange
        Public Mimimum As Double
        Public Maximum As Double
    End Structure
    ''' <summary>
    ''' MemberwiseClone copies every field shallowly, and the lines below re-create the members that
    ''' must not be shared. DtbTitle, DtbDescription and ControlFont are not re-created, so the
    ''' clone and the original refer to the same arrays and the same font.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim obj As CtrlWinClass
        obj = DirectCast(Me.MemberwiseClone(), CtrlWinClass)
        obj.VarAddressAndSize = CType(Me.VarAddressAndSize.Clone, MyVarAddressAndSize)

        obj.DtbScaling = CType(DtbScaling.Clone(), ScaleConverter)
        obj.CustomScaling = CType(CustomScaling.Clone(), ScaleConverter)
        obj.CalibrazionePassaggio = CalibrazionePassaggio
        ' The clone starts with an empty smoothing history, so its Dato_ING_Scaled reads 0 until a
        ' value is assigned to it.
        obj.StorageForSmoothing = New List(Of Double)
        ' ValueRange is a structure, so copying each element gives the clone range lists it can
        ' change without touching the original's ranges.
        obj.RedAlertRangesValuesArray = New List(Of ValueRange)
        For Each onerange As ValueRange In Me.RedAlertRangesValuesArray
            Dim re As ValueRange
            re.Mimimum = onerange.Mimimum
            re.Maximum = onerange.Maximum
            obj.RedAlertRangesValuesArray.Add(re)
        Next
        obj.YellowAlertRangesValuesArray = New List(Of ValueRange)
        For Each onerange As ValueRange In Me.YellowAlertRangesValuesArray
            Dim re As ValueRange
            re.Mimimum = onerange.Mimimum
            re.Maximum = onerange.Maximum
            obj.YellowAlertRangesValuesArray.Add(re)
        Next
        obj.OkRangesValuesArray = New List(Of ValueRange)
        For Each onerange As ValueRange In Me.OkRangesValuesArray
            Dim re As ValueRange
            re.Mimimum = onerange.Mimimum
            re.Maximum = onerange.Maximum
            obj.OkRangesValuesArray.Add(re)
        Next
        Return obj
    End Function

    ''' <summary>
    ''' True only when the last read succeeded, the device name is set, the device is in DevIDVAR
    ''' and its static table start address is valid. The checks run in this order so the dictionary
    ''' is indexed only after ContainsKey has confirmed the key.
    ''' </summary>
    Public Function CanCommunicate(servernodeslist As IxraDex) As Boolean

        If Not RisultatoUltimaLettura Then
            Return False
        End If
        ' The name comes back trimmed. DbMis_set stores it upper-cased but DbMisBasePuro_set
        ' stores it as given, so whether the lookup below matches depends on the case the setter
        ' received.
        If Me.DbMisBasePuro_get() = "" Then
            Return False
        End If
        If Not servernodeslist.ECTCommObj.DevIDVAR.ContainsKey(Me.DbMisBasePuro_get) Then
            Return False
        End If

        Return servernodeslist.ECTCommObj.DevIDVAR(DbMisBasePuro_get).StaticTableStartAddress.IsOK

    End Function

    ''' <summary>
    ''' Returns the first reason that applies, in the order below. A disconnected server is reported
    ''' ahead of a lock, missing authorisation or an unknown address. NOERROR is returned when
    ''' communication is possible and no password check blocks the control.
    ''' </summary>
    Public Function NoCommunicationDictionaryID(ByVal is_connected_to_server As Boolean, ByVal isMyTurn As Boolean, ByVal servernode As IxraDex, ByVal CalibrationPass_Ok As Boolean) As DisplayErrorReason
        NoCommunicationDictionaryID = DisplayErrorReason.NOERROR


        ''''''''''''''''''''''''''''
        'VERIFY IF WE CAN COMMUNICATE
        If Not Me.CanCommunicate(servernode) Then

            If Not is_connected_to_server Then
                NoCommunicationDictionaryID = DisplayErrorReason.DISCONNECTEDFROMSERVER
                Exit Function
            End If

            If Not isMyTurn Then
                NoCommunicationDictionaryID = DisplayErrorReason.SERVERISLOCKEDBYANOTHERCLIENT
                Exit Function
            End If

            If Not Me.Autorizzato Then
                NoCommunicationDictionaryID = DisplayErrorReason.UNAUTHORIZEDFEATURE
                Exit Function
            End If

            ' Or evaluates both operands, so Illeggibile is called even when the size is not
            ' positive.
            If (Me.VarAddressAndSize.VarSource.CustomSize(True) <= 0) Or Me.VarAddressAndSize.VarSource.Illeggibile() Then
                NoCommunicationDictionaryID = DisplayErrorReason.UNKNOWNADDRESS
                Exit Function
            End If
            ' Fallback reason when none of the specific checks above applied.
            If Not Me.CanCommunicate(servernode) Then
                NoCommunicationDictionaryID = DisplayErrorReason.CANNOTCOMMUNICATE
                Exit Function
            End If
        Else
            'If we can correctly communicate... only a password protected calibration can still block a potentiometer.
            If Me.tipo = 103 And Not CalibrationPass_Ok Then
                NoCommunicationDictionaryID = DisplayErrorReason.PASSWORDPROTECTEDCALIBRATION
                Exit Function
            End If
        End If
        '''''''''''''''''''''''''''''''''''''
    End Function

    ''' <summary>
    ''' Expected format is "min;max" pairs joined by "&amp;". For example, "1,5;3&amp;10;20" gives
    ''' the ranges 1.5–3 and 10–20. A chunk without exactly one ";" is skipped, and an empty string
    ''' leaves the list empty. A non-numeric bound is stored as 0, because the error flag of
    ''' ValVirgole is not read. A minimum greater than the maximum is kept as given.
    ''' </summary>
    Public Sub SetRedAlertRangeValuesFromString(ByVal RedAlertRangesString As String)
        ' The previous ranges are discarded even when the new string holds no valid pair.
        RedAlertRangesValuesArray.Clear()
        Dim redAlertRangeStringChunks() As String = Split(RedAlertRangesString, "&")
        For Each RedAlertRange As String In redAlertRangeStringChunks
            'Go To Next One if the string format does not correspond to MIN;MAX
            Dim temparray() As String = Split(RedAlertRange, ";")
            If temparray.Length <> 2 Then Continue For
            Dim tmprange As ValueRange
            tmprange.Mimimum = Me.ValVirgole(temparray(0))
            tmprange.Maximum = Me.ValVirgole(temparray(1))

            RedAlertRangesValuesArray.Add(tmprange)
        Next
    End Sub
    ''' <summary>
    ''' Same format and rules as SetRedAlertRangeValuesFromString.
    ''' </summary>
    Public Sub SetYellowAlertRangeValuesFromString(ByVal YellowAlertRangesString As String)
        YellowAlertRangesValuesArray.Clear()
        Dim yellowAlertRangeStringChunks() As String = Split(YellowAlertRangesString, "&")
        For Each YellowAlertRange As String In yellowAlertRangeStringChunks
            'Go To Next One if the string format does not correspond to MIN;MAX
            Dim temparray() As String = Split(YellowAlertRange, ";")
            If temparray.Length <> 2 Then Continue For
            Dim tmprange As ValueRange
            tmprange.Mimimum = Me.ValVirgole(temparray(0))
            tmprange.Maximum = Me.ValVirgole(temparray(1))
            YellowAlertRangesValuesArray.Add(tmprange)
        Next
    End Sub
    ''' <summary>
    ''' Same format and rules as SetRedAlertRangeValuesFromString.
    ''' </summary>
    Public Sub SetOkRangeValuesFromString(ByVal OkRangesString As String)
        OkRangesValuesArray.Clear()
        Dim OkRangeStringChunks() As String = Split(OkRangesString, "&")
        For Each OkRange As String In OkRangeStringChunks
            'Go To Next One if the string format does not correspond to MIN;MAX
            Dim temparray() As String = Split(OkRange, ";")
            If temparray.Length <> 2 Then Continue For
            Dim tmprange As ValueRange
            tmprange.Mimimum = Me.ValVirgole(temparray(0))
            tmprange.Maximum = Me.ValVirgole(temparray(1))
            OkRangesValuesArray.Add(tmprange)
        Next
    End Sub

    Public Sub SetRangeValuesFromStrings(ByVal RedAlertRangesString As String, ByVal YellowAlertRangesString As String, ByVal OkRangesString As String)
        SetRedAlertRangeValuesFromString(RedAlertRangesString)
        SetYellowAlertRangeValuesFromString(YellowAlertRangesString)
        SetOkRangeValuesFromString(OkRangesString)
    End Sub
    ''' <summary>
    ''' Writes each range as min;max, joined by "&amp;", which is the layout the matching Set method
    ''' parses. An empty list gives "", which reads back as an empty list.
    ''' </summary>
    Public Function GetRedAlertRangeValuesString() As String
        Dim MyStringList As New List(Of String)
        For Each RedAlertRange As ValueRange In RedAlertRangesValuesArray
            MyStringList.Add(NUM_to_STRINGA_decimali_significativi(RedAlertRange.Mimimum, 10, ".") & ";" & _
                             NUM_to_STRINGA_decimali_significativi(RedAlertRange.Maximum, 10, "."))
        Next
        If MyStringList.Count > 0 Then
            Return Join(MyStringList.ToArray, "&")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Same layout as GetRedAlertRangeValuesString.
    ''' </summary>
    Public Function GetYellowAlertRangeValuesString() As String
        Dim MyStringList As New List(Of String)
        For Each YellowAlertRange As ValueRange In YellowAlertRangesValuesArray
            MyStringList.Add(NUM_to_STRINGA_decimali_significativi(YellowAlertRange.Mimimum, 10, ".") & ";" & _
                             NUM_to_STRINGA_decimali_significativi(YellowAlertRange.Maximum, 10, "."))
        Next
        If MyStringList.Count > 0 Then
            Return Join(MyStringList.ToArray, "&")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Same layout as GetRedAlertRangeValuesString.
    ''' </summary>
    Public Function GetOkRangeValuesString() As String
        Dim MyStringList As New List(Of String)
        For Each OkRange As ValueRange In OkRangesValuesArray
            MyStringList.Add(NUM_to_STRINGA_decimali_significativi(OkRange.Mimimum, 10, ".") & ";" & _
                             NUM_to_STRINGA_decimali_significativi(OkRange.Maximum, 10, "."))
        Next
        If MyStringList.Count > 0 Then
            Return Join(MyStringList.ToArray, "&")
        Else
            Return ""
        End If
    End Function

    Public Sub GetRangeValuesStrings(ByRef RedAlertRangesString As String, ByRef YellowAlertRangesString As String, ByRef OkRangesString As String)
        RedAlertRangesString = GetRedAlertRangeValuesString()
        YellowAlertRangesString = GetYellowAlertRangeValuesString()
        OkRangesString = GetOkRangeValuesString()
    End Sub

    Public Sub New()
        STRdbMisBasePuro = ""
        STRdbMisBase__NO_Domanda_Finale_NO_Estensione = ""
        STRdbMisCompleto__Domanda_Finale_e_Estensione = ""
        STRdbMisDescrizione = ""
        CommandEnabled = False
        CommandSizeIsDefined = False
        CommandValue_ON = ""
        CommandValue_OFF = ""
        LastAssignedSwitchStatus = 0
        MyKeyInCollection = ""
        STRdbMisCompleto__Domanda_Finale_e_Estensione = ""
        CalibrazionePassaggio.Initialize()
        StoreToCalibration1Enable = False
        StoreDescriptorName = ""
        PotentiometerStoreMap_ECUOnLine_CalibrationPasswordIsOk = True
        AsapName = ""
        ' ReDim with upper bound 10 gives 11 elements, indices 0 to 10. Each one starts as "", so
        ' any index can be read without a null check.
        ReDim DtbTitle(10)
        ReDim DtbDescription(10)
        For i As Int32 = 0 To 10
            DtbTitle(i) = ""
            DtbDescription(i) = ""
        Next
        DtbScaling = New ScaleConverter
        DtbAuxiliaryText = ""
        DtbFormat = ""
        DtbELFVarType = 0
        CustomScaling = New ScaleConverter
        CustomTitle = ""
        CustomAuxiliaryText = ""
        CustomDescription = ""
        CustomFormat = ""
        DatoHex_Originale = ""
        DatoHex_Interpretato = ""
        BitSequence = ""
        Valore_ULONG_DaDevice = 0
        Valore_FLOAT_DaDevice = 0
        StorageForSmoothing = New List(Of Double)
        _SmoothingLevel = 0
        ' A new control has no value yet, so its last F4 string starts as NO_VALID_VALUE.
        LastF4ValorePotComeStringa_ING = NO_VALID_VALUE
        ' Matches the default SamplingType PER_PASSO set below, for which SettaLetturaContinua
        ' would also give True.
        LetturaContinua = True
        MinimumSamplingIntervalInSeconds = 0
        SamplingType = SamplingTypes.PER_PASSO
        ' Cloned so the control owns its font instead of sharing the framework's default font
        ' object.
        ControlFont = CType(System.Windows.Forms.Control.DefaultFont.Clone(), Font)
        VarAddressAndSize.VarSource.Initialize()
    End Sub

    ''' <summary>
    ''' Returns true if the control is connected to a table descriptor associated to the calibration button
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ComePotenziometroHaTabellaLaterale() As Boolean
        ' All three must hold: the store link is enabled, a descriptor name is set and the store
        ' map is visible.
        Return Me.StoreToCalibration1Enable And Me.StoreDescriptorName <> "" And Me.StoreMapVisibility
    End Function

    ''' <summary>
    ''' CREATED TO KNOWN IF IT IS NECESSARY TO LOAD CONTROL IN THE READ CYCLE
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SettaLetturaContinua()
        ' Only these two sampling types keep the control in the continuous read cycle, and any
        ' other type turns it off. The flag is not updated when SamplingType changes, so call this
        ' after each change.
        LetturaContinua = (SamplingType = SamplingTypes.CON_AD_OGNI_GIRO) Or (SamplingType = SamplingTypes.PER_PASSO)
    End Sub


    ' Inoltre, siccome l'ordine di distruzione degli oggetti non è racchiudibile in un ordine fisso, viene utilizzata questa classe per distruggere coerentemente oggetti che dipendono l'uno dall'altro. 
    ''' <summary>
    ''' Elimina la memoria associata all'oggetto. Intende ottimizzare le prestazioni, evitare che si introducano bug dovuti ad una errata distruzione dell'oggetto.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is released yet. The flag only makes repeat calls do nothing, and it is set even
        ' when it was already True.
        If Not Me.disposed Then
            If disposing Then
                ' Distruzione delle risorse gestite dell'oggetto
                ' Se l'oggetto detiene oppure utilizza risorse distruggile.
            End If
            ' Distruzione delle risorse condivise (referenze a COM e a componenti non gestiti).

        End If
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Elimina la memoria associata all'oggetto. Intende ottimizzare le prestazioni, evitare che si introducano bug dovuti ad una errata distruzione dell'oggetto.
    ''' Use the Dispose Method to release the resources.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Non account for in the Garbage: allertare il GC per evitare chiamate multiple a Dispose().     
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "DBMIS VARIABLES FOR saving informations"

    Public Sub DbMis_set(ByVal FullDeviceFilePathWithOUTELFName As String, _
                         ByVal FullDeviceFilePathWITHELFName As String, _
                         ByVal DBmisDescrizione_IN As String)
        ' Only the file name without extension is kept, upper-cased, so "C:\Dev\motor.elf" gives
        ' "MOTOR". The next two keep the full path, upper-cased below the data folder (file names
        ' are case-sensitive here), while the description keeps its case.
        STRdbMisBasePuro = System.IO.Path.GetFileNameWithoutExtension(FullDeviceFilePathWithOUTELFName).ToUpper
        STRdbMisBase__NO_Domanda_Finale_NO_Estensione = DevicePathInUpperCase(FullDeviceFilePathWithOUTELFName)
        STRdbMisCompleto__Domanda_Finale_e_Estensione = DevicePathInUpperCase(FullDeviceFilePathWITHELFName)
        STRdbMisDescrizione = DBmisDescrizione_IN
    End Sub

    Private Shared Function DevicePathInUpperCase(ByVal deviceFullPath As String) As String
        Dim dataFolder As String = LandaVik.Folders.GET_Directory_Data_ECT("")
        If dataFolder <> "" AndAlso deviceFullPath.StartsWith(dataFolder, StringComparison.OrdinalIgnoreCase) Then Return dataFolder & deviceFullPath.Substring(dataFolder.Length).ToUpper
        Return deviceFullPath.ToUpper
    End Function

    Public Sub DbMisBasePuro_set(ByVal DeviceName As String)
        STRdbMisBasePuro = DeviceName
    End Sub

    ''' <summary>
    ''' Returned trimmed, while the stored string keeps any surrounding spaces.
    ''' </summary>
    Public Function DbMisBasePuro_get() As String
        Return STRdbMisBasePuro.Trim
    End Function

    Public Function DbMisBase_get() As String
        Return STRdbMisBase__NO_Domanda_Finale_NO_Estensione.Trim
    End Function

    Public Function DbMisCompleto_get() As String
        Return STRdbMisCompleto__Domanda_Finale_e_Estensione.Trim
    End Function

    Public Function DbMisDescrizione_get() As String
        Return STRdbMisDescrizione.Trim
    End Function
#End Region

#Region "Functions to access Width and Height of the control on screen"

    Public Function GetGraphicLedOrGaugeOrCustomControlSize() As Int32
        Return LedOrGaugeOrCustomControlSize
    End Function
    Public Function GetGraphicControlXPosition() As Int32
        Return ControlUnzoomedXPosition
    End Function
    ''' <summary>
    ''' CInt rounds to the nearest integer and sends halves to the even neighbour, so 2.5 gives 2
    ''' and 3.5 gives 4.
    ''' </summary>
    Public Function GetGraphicLarghezzaTesto1() As Int32
        Return CInt(LarghezzaTesto1)
    End Function
    Public Function GetGraphicLarghezzaTesto2() As Int32
        Return CInt(LarghezzaTesto2)
    End Function
    Public Function GetGraphicLarghezzaTestoV() As Int32
        Return CInt(LarghezzaTestoV)
    End Function

    Public Function GetGraphicControlYPosition() As Int32
        Return ControlUnzoomedYPosition
    End Function
    Public Function GetGraphicControlFont() As Font
        'This is the font at the ZOOM = 1 
        Return ControlFont
    End Function
#End Region

    ''' <summary>
    ''' Accepts "," or "." as the decimal separator, so "1,5" and "1.5" both give 1.5. Nothing,
    ''' exponents, spaces and more than one separator are rejected with Errore = True and a result
    ''' of 0. A 0 result alone therefore does not mean failure.
    ''' </summary>
    Public Function ValVirgole(ByVal stringa As String, Optional ByRef Errore As Boolean = False) As Double

        Errore = False
        'Potrebbe esserci convenienza ad usare replaceB
        If stringa Is Nothing Then
            Errore = True
            Return 0
        End If

        ' Converted to "." because Val reads only "." as the decimal separator, whatever the
        ' system culture.
        stringa = stringa.Replace(",", ".")

        If Not NumericPattern.IsMatch(stringa) Then
            Errore = True
            Return 0
        End If
        Return Val(stringa)

    End Function
    ''' <summary>
    ''' Allows an optional sign, digits with at most one ".", at least one digit and trailing CR/LF
    ''' only. Under this rule "5." and ".5" pass, while "." and "" do not. Field initialisers run
    ''' before the constructor body, so the pattern exists before any method call.
    ''' </summary>
    Private NumericPattern As New System.Text.RegularExpressions.Regex("^[+-]?(?:\d+\.?\d*|\d*\.?\d+)[\r\n]*$",
                                                                    System.Text.RegularExpressions.RegexOptions.Compiled)
End Class
