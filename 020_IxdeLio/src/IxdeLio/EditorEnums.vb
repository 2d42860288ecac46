Namespace IxdeLio
''' <summary>
''' Numbers the editor's code names: property-bar groups and items of the pickers, the messages
''' and input boxes of the language file, representation indexes and field type codes.
''' </summary>
Public Module EditorEnums

    ''' <summary>
    ''' Groups (HIDDEN_*) and items of the channel pickers on the channels bar; the bar's own
    ''' groups are 0 to 7 and its items below 80.
    ''' </summary>
    Public Enum CHANNELS_PICKERS
        HIDDEN_PICKERS = 8
        HIDDEN_EXECUTIONLIST_PICKER = 9
        HIDDEN_EXECUTIONNONLIST_PICKERS = 10
        ADD_PICKER = 80
        DEVICES_PICKER = 81
        VIRTUAL_PICKERS_TYPE_SELECTION = 82
    End Enum

    Public Enum VirtualChannels_Pickers
        HIDDEN_VIRTUAL_PICKERS = 8
    End Enum

    ''' <summary>
    ''' Messages of the language file (MSG table) the code names.
    ''' </summary>
    Public Enum EditorMessages
        VuoiSalvareLeModifiche_YesNoCancel = 1
    End Enum

    ''' <summary>
    ''' Debug message levels of SendDebugMessage.
    ''' </summary>
    Public Enum MelriRen
        DebugMessageInfo = 3
    End Enum

    Public Enum DEVICEEDITOR_MSGBOX
        AlreadyLinkedFormulaError = 300
        AlreadyUsedMeasurementArea = 301
    End Enum

    ''' <summary>
    ''' Input boxes of the language file (InputBox table).
    ''' </summary>
    Public Enum DEVICEEDITOR_INPUTBOX_ID
        Dev_FormulaID = 40
        Dev_NewFormulaID = 41
    End Enum

    ''' <summary>
    ''' Representation indexes (REPRESENTATION_TYPE_INDEXLIST) of the bit and text values.
    ''' </summary>
    Public Enum ECTCalibrationRepresentationTypeId
        BitMask = LandaVik.LorneNex.REPRESENTATION_TYPE_INDEXLIST.BINARY
        ASCIIREPR = LandaVik.LorneNex.REPRESENTATION_TYPE_INDEXLIST.TEXT
    End Enum

    ''' <summary>
    ''' The field types the ELF symbol lists pass to AggiungiCampo, under their ADODB names.
    ''' </summary>
    Public Enum DataTypeEnum
        adBSTR = LandaVik.dbELVENODbTypeNumber.String
        adSmallInt = LandaVik.dbELVENODbTypeNumber.Int16
    End Enum

End Module
End Namespace
