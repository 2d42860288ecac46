Namespace App.State
Partial Module ApplicationState

    ''' <summary>
    ''' The screen-based multiplier of this window's screen (TorriRix.ScreenInfo), set when the main form loads: the
    ''' editor scales its fonts and nodes by it, and reads it under the names below.
    ''' </summary>
    Public ScreenScaleFactor As Single = 1

    Public ReadOnly Property NodeStyle As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property FontSize As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property FontSizeLevel As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property MenuFontSizeInPoints As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property StripFontSize As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property TextboxFontSizeType As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property CurrentFontSize As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property CustomFontSize As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property LanguageFont As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property
    Public ReadOnly Property LanguageSettings As Single
        Get
            Return ScreenScaleFactor
        End Get
    End Property

    ''' <summary>The binary-value grid's sort direction (setting BinaryValueEditGrid/SortDirection: 1 or 2).</summary>
    Public GridSortDirection As Integer

    ''' <summary>
    ''' The same sort direction under its other names.
    ''' </summary>
    Public Property BinaryEditSortDirection As Integer
        Get
            Return GridSortDirection
        End Get
        Set(value As Integer)
            GridSortDirection = value
        End Set
    End Property
    Public Property BinaryGridSortDirection As Integer
        Get
            Return GridSortDirection
        End Get
        Set(value As Integer)
            GridSortDirection = value
        End Set
    End Property

    ''' <summary>Whether a change of the calibration name and date asks first (setting NameAndDateChange/ConfirmationRequest: 0 or 1).</summary>
    Public NameAndDateChangeConfirm As Integer

    ''' <summary>
    ''' The same choice under its other names.
    ''' </summary>
    Public Property NameDateConfirmFlag As Integer
        Get
            Return NameAndDateChangeConfirm
        End Get
        Set(value As Integer)
            NameAndDateChangeConfirm = value
        End Set
    End Property
    Public Property AskChangeNameMode As Integer
        Get
            Return NameAndDateChangeConfirm
        End Get
        Set(value As Integer)
            NameAndDateChangeConfirm = value
        End Set
    End Property

    ''' <summary>Whether the array information shows (setting ShowArrayInfo: 0 or 1).</summary>
    Public ShowArrayInfo As Integer

    ''' <summary>
    ''' The same choice under its other name.
    ''' </summary>
    Public Property ShowArrayInfoFlag As Integer
        Get
            Return ShowArrayInfo
        End Get
        Set(value As Integer)
            ShowArrayInfo = value
        End Set
    End Property

    ''' <summary>1: the object type labels carry their width and qualifiers.</summary>
    Public DetailLevel As Integer
    Public Conf_Edit_Prima_Conf_DB_Master As Integer
    ''' <summary>The sort state the input box hands back.</summary>
    Public InputBoxState As Integer

    ''' <summary>The calibration sessions, one per editor slot (the same array as Calibrations).</summary>
    Public ReadOnly Property DeviceSessions As TalvaLor.Calibration()
        Get
            Return Calibrations
        End Get
    End Property

End Module
End Namespace
