Namespace AppState
    Module DisplayState
        ''' <summary>
        ''' Definisce il componente per la gestione di una sequenza di Aree
        ''' </summary>
        Public Structure ItemWrapper
            Public Payload As ItemPayload
        End Structure

        Public Structure Padding2
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
            ' The same rectangle seen as the points where the mouse went down and up.
            Public Property MOUSE_DOWN_X_px As Integer
                Get
                    Return Left
                End Get
                Set(value As Integer)
                    Left = value
                End Set
            End Property
            Public Property MOUSE_DOWN_Y_px As Integer
                Get
                    Return Top
                End Get
                Set(value As Integer)
                    Top = value
                End Set
            End Property
            Public Property MOUSE_UP_X_px As Integer
                Get
                    Return Right
                End Get
                Set(value As Integer)
                    Right = value
                End Set
            End Property
            Public Property MOUSE_UP_Y_px As Integer
                Get
                    Return Bottom
                End Get
                Set(value As Integer)
                    Bottom = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Reset leaves Row and Group at -1 but Column at 0, so a -1 test detects a reset Row or
        ''' Group but never a reset Column.
        ''' </summary>
        Public Structure PageRecord
            Public Caption As String ' Stringa di formattazione per dati export
            Public Row As Integer ' Numero imbarcazione attuale
            Public Column As Integer ' Numero bindok attuale
            Public Group As Integer ' ID della CtrlWin selezionata
            Public Note As String ' Selettore del dato da salvare
            Public Code As String ' Selettore della sorgente
            Public Sub Reset()
                Caption = ""
                Row = -1
                Column = 0
                Group = -1
                Note = ""
                Code = ""
            End Sub
        End Structure

        Public Structure ProgramInfo
            Public Title As String
            Public FilePath As String
            Public Version As String
        End Structure

        Public Structure KeyValueEntry
            Public Key As String
            Public Value As String
            Public Order As Integer
            Public IsEnabled As Boolean
        End Structure

        ''' <summary>
        ''' Software is a class reference inside a structure, so copying a DisplaySettings value
        ''' shares the same SoftwareInfo; use its Clone to get an independent copy.
        ''' </summary>
        Public Structure DisplaySettings
            ' Nome del bottone
            Public Name As String
            ' Chiave di riferimento
            Public Priority As Integer
            ' Descrizione dell'elemento
            Public Caption As String
            ' Stringa aggiuntiva
            Public Description As String
            ' Definisce la funzione associata al bottone
            Public Hint As String
            ' Descizione associata al pulsante
            Public Footer As String
            ' Definisce la finestra a cui appartiene il pulsante
            Public Columns As Integer
            ' Definisce la categoria d'appartenenza del pulsante
            Public Software As SoftwareInfo
            ' Definisce la selezione associata al pulsante
            Public Source As String
            ' Definisce la posizione nel menu
            Public Count As Integer
            ' Specifica se il pulsante è un attivo attualmente
            Public IsVisible As Boolean
            ' Specifica se il pulsante è selezionato
            Public IsActive As Boolean
            ' Descrizione da visualizzare sul pulsante
            Public Owner As String
            ' Specifica se nella descrizione è incluso un carattere da sottolineare
            Public IsEditable As Boolean
            ' Specifica se il pulsante è Abilitato o No
            Public IsReadOnly As Boolean
            ' Specifica se il pulsante può essere inserito nella barra F
            Public IsDefault As Boolean

            ' The channel and calibration picker (FrmDeviceChannel) and the windows that open it exchange
            ' these: what to offer (filters, kinds), and what was chosen.
            Public AddedDeviceDescription As String
            Public AddedDeviceName As String
            Public ApriReportS As Boolean
            Public Browse_ElementNumber As Boolean
            Public Browse_minValue As Boolean
            Public CalibrationIndex As Integer
            Public CalibrationInfo As SoftwareInfo
            Public CalibrationMode As Boolean
            Public CalibrationNumber As Integer
            Public CalibrationSelectionEnabled As Boolean
            Public CalibrationType As SoftwareInfo
            Public ChannelDescriptor As SoftwareInfo
            Public ChannelName As String
            Public ChannelSelectionEnabled As Boolean
            Public CommParameters As Integer
            Public Counter As Integer
            Public DefFullNameS As String
            Public Descriptor As SoftwareInfo
            Public DeviceChannelIndex As Integer
            Public DeviceDbName As String
            Public DeviceFileName As String
            Public DeviceFilter As String
            Public DeviceFullName As String
            Public DeviceFullPath As String
            Public DeviceIndex As Integer
            Public DeviceKey As String
            Public DeviceLoaded As Boolean
            Public DeviceNumber As Integer
            Public DeviceOkFlag As Boolean
            Public DevicePath As String
            Public DeviceSerialNumber As String
            Public DeviceShortName As String
            Public DialogAccepted As Boolean
            Public ELFnamewithoutextension As String
            Public ElementNumber As Integer
            Public ElfOriented As Boolean
            Public ElfPath_And_DeviceName As String
            Public Enabled As Boolean
            Public EseguiDirect As Boolean
            Public Extended As Boolean
            Public FilterIndex As Integer
            Public FilterText As String
            Public FormBaseBasePath As String
            Public FullDataBasePath As String
            Public FullDeviceDataELVENOAddress As String
            Public GroupName As String
            Public Host As String
            Public IsCalibrationRequest As Boolean
            Public IsDrawingBehaviour As Boolean
            Public IsEditMode As Boolean
            Public IsLineVariable As Boolean
            Public IsSelectionRequest As Boolean
            Public LastOrAverage As Integer
            Public LineString As String
            Public ListTypeWording As String
            Public LoadExistingDataBase As Boolean
            Public LoadFilePreAllEvent As Integer
            Public LoadFileSelected As String
            Public Message As String
            Public MinValue As String
            Public Modified As Boolean
            Public NoUnitMinValue As Boolean
            Public OmeCode As String
            Public ParamAllS As String
            Public PendingCounter As Integer
            Public PendingMessage As String
            Public RecordNumber As Integer
            Public RecordType As Boolean
            Public RequestedCalibrationInfo As SoftwareInfo
            Public RequestedCalibrationNumber As Integer
            Public RequestedCalibrationSource As String
            Public RequiredElvenoId As String
            Public SearchToBeRemovedLinkedDevices As Boolean
            Public SelectChannel As Boolean
            Public SelectedChannelIndex As Integer
            Public SelectedChannelName As String
            Public SelectedDeviceId As String
            Public SelectedDeviceIndex As Integer
            Public SelectedDeviceName As String
            Public SelectedFormDeviceName As String
            Public SelectedFormName As String
            Public SelectionCategory As String
            Public ShowCurves As Boolean
            Public ShowElementNumber As Boolean
            Public ShowTabAndAdr As Boolean
            Public ShowUnitCodeGroup As Boolean
            Public SingleSelection As Boolean
            Public SpecificDeviceDataBasePath As String
            Public SpecificDeviceElfPath As String
            Public StatusCounter As Integer
            Public StatusMessage As String
            Public TableDemarcation As String
            Public TableName As String
            Public TitleS As String
            Public TitolotabS As String
            Public Type As String
            Public UnitCode As String
            Public UseDepProp As Boolean
            Public Used As Boolean
            Public confirmStr As Boolean
            Public formpath As String
            Public iDCan As String
            Public testataTestCheck As Boolean
        End Structure

        ' Definisce il tipo Array di CtrlWin contentente i dati di telecontrollo della singola CtrlWin
        Public Structure ColumnInfo
            ' Stringa delle descrizioni
            Public Header As String
            ' Flag che abilita il Trend (0=disabilitato - >0= abilitato)
            Public MinWidth As UInt32
            ' flag che gestisce la visualizzazione del limite di Allarme (0=disabilitato, >0=abilitato)
            Public MaxWidth As UInt32
        End Structure

        ''' <summary>
        ''' BorderPen and FillBrush must be assigned before Draw is called with IsVisible True; while
        ''' inactive, Draw paints nothing and touches neither.
        ''' </summary>
        Public Class CellDrawInfo ' Indica il cursore di cattura del Trend
            Public X As Integer
            Public Y As Integer
            Public Width As Integer
            Public Height As Integer
            Public IsVisible As Boolean = False ' Indica se il cursore è attivo 
            Public BorderPen As Pen
            Public FillBrush As Brush

            ''' <summary>
            ''' The fill is painted after the outline over the same X, Y, Width, Height, so an
            ''' opaque FillBrush covers the outline's top and left edges and leaves the right and
            ''' bottom ones visible.
            ''' </summary>
            Public Sub Draw(ByVal Grf As Graphics)
                If IsVisible Then
                    Grf.DrawRectangle(BorderPen, X, Y, Width, Height)
                    Grf.FillRectangle(FillBrush, X, Y, Width, Height)
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Left and Top are backed by leftValue and topValue, which DrawMarker reads directly, so
        ''' setting either property moves the marker.
        ''' </summary>
        Public Class DotMarker ' Indica il cursore di cattura del Trend
            Public Property Left As Integer
                Get
                    Left = leftValue
                End Get
                Set(value As Integer)
                    leftValue = value
                End Set
            End Property
            Private leftValue As Integer

            Public Property Top As Integer
                Get
                    Top = topValue
                End Get
                Set(value As Integer)
                    topValue = value
                End Set
            End Property
            Private topValue As Integer

            Public MarkerPen As Pen
            Public MarkerBrush As Brush

            ''' <summary>
            ''' A 1 by 1 rectangle outlined with a one-pixel pen covers a 2 by 2 pixel block
            ''' starting at Left, Top.
            ''' </summary>
            Public Sub DrawMarker(ByVal Grf As Graphics)
                Grf.DrawRectangle(MarkerPen, leftValue, topValue, 1, 1)
            End Sub
        End Class

        ' Continene le proprietà associate ad un pulsante
        Public Class SoftwareInfo
            Implements ICloneable

            ' Descrizione del comando
            Private softwareName As String = ""
            ' Categoria d'appartenenza del Comando
            Private softwareCategory As LandaVik.LorneNex.SoftwareCategory = LandaVik.LorneNex.SoftwareCategory.Undefined

            ' Costruttore
            Public Sub New()
            End Sub

            ' Inizializza il Builder
            Public Sub New(ByVal Nome As String, ByVal Categoria As LandaVik.LorneNex.SoftwareCategory)
                softwareName = Nome
                softwareCategory = Categoria
            End Sub

            ' Effettua il clone dell'oggetto
            Public Function Clone() As Object Implements ICloneable.Clone
                ' Both private fields are copied into a new instance, and no member changes them
                ' after construction, so the clone stays equal to the source; the result is typed
                ' Object and must be cast back to SoftwareInfo.
                Dim MyClone As SoftwareInfo

                ' Crea il builder
                MyClone = New SoftwareInfo
                ' Legge le proprietà del pulsante
                With MyClone
                    .softwareName = softwareName
                    .softwareCategory = softwareCategory
                End With

                ' Ritorna il clone
                Return MyClone
            End Function

            ' Ritorna la descrizione del Comando
            Public Function GetName() As String
                Return softwareName
            End Function

            ' Ritorna la categoria d'appartenenza
            Public Function GetCategory() As LandaVik.LorneNex.SoftwareCategory
                Return softwareCategory
            End Function
        End Class

        ''' <summary>
        ''' Definisce l'oggetto per il telecontrollo del simulatore
        ''' </summary>
        Public CurrentScreen As Screen = Nothing
        Public ScaleFactor As Single = 1
        Public IsReady As Boolean = True
        Public IsStarting As Boolean = False
        Public IsLoading As Boolean = False
        Public ActiveIndex As Integer
        Public IsRefreshing As Boolean
        Public RefreshCounter As Integer
        Public IsDirty As Boolean
        Public MaxAttempts As Integer = 3
        Public LastMessage As String
        Public PendingCount As Integer
        ''' <summary>
        ''' True while a properties editor is open: ShowDisplay sets it and HideDisplay clears it,
        ''' and HideDisplay only saves bounds and hides the editor while it is True.
        ''' </summary>
        Public IsFormSuspended As Boolean
        ''' <summary>
        ''' True only for the duration of PropertiesForm.Show, so code reached from the form's load
        ''' and show events can tell it is running inside ShowDisplay.
        ''' </summary>
        Public IsShowingDisplay As Boolean
        ''' <summary>
        ''' Set by ShowDisplay and not cleared by HideDisplay, so after closing it still holds the
        ''' last edited index.
        ''' </summary>
        Public CurrentDisplayIndex As Integer
        Public CurrentDisplayName As String
        ''' <summary>
        ''' False until HideDisplay first stores the editor's bounds; SavedLocation and SavedSize
        ''' are only applied while this is True.
        ''' </summary>
        Public HasSavedBounds As Boolean = False
        Public SavedLocation As Point
        Public SavedSize As Size
        Public Settings As DisplaySettings
        ''' <summary>
        ''' Nothing until allocated; reading an element before that throws.
        ''' </summary>
        Public PageRecords() As PageRecord
        Public IsLocked As Boolean
        Public ScreenNames As String()
        Public ProfileName As String
        Public ConfigPath As String
        Public DataPath As String
        Public MaxRows As Integer
        Public MaxColumns As Integer
        Public RowSpacing As Integer
        Public ColumnSpacing As Integer
        Public ShowGrid As Boolean
        Public TotalBytes As Long
        Public OffsetX As Integer
        ' The controls' default colours (a device's TabCan row may name its own, and a control whose
        ' value colours are equal takes these): title background, value text and value background,
        ' black on white.
        Public OffsetY As Integer = &HFFFFFF
        Public TimerInterval As Integer = 0
        Public RetryCount As Integer = &HFFFFFF
        ''' <summary>
        ''' Created empty here, while WarningMessages and HistoryItems below stay Nothing until
        ''' assigned and InfoMessages is created empty.
        ''' </summary>
        Public TabContainers As New List(Of MelriZa.UserControlTabContainer)
        Public ActiveTabContainer As MelriZa.UserControlTabContainer
        Public ScreenContents() As MelriZa.ScreenContent

        ' Array dello stato generale delle CtrlWin (Mem Access)
        Public DisplayForms() As App.Calibration.DisplayWindow = {}

        Public BaseDelay As Integer
        Public ScrollOffset As Integer
        Public ZoomLevel As Integer
        Public Timeout As Integer
        Public RetryLimit As Integer
        Public FrameCount As Integer
        Public TickCount As Integer
        Public SelectedCount As Integer
        Public MinWidth As Integer
        Public MinHeight As Integer

        Public InfoMessages As New List(Of String)
        Public DisplayMode As DisplayOpeningMode
        Public WarningMessages As List(Of String)
        Public ViewMode As FixedAreaPosition = FixedAreaPosition.Bottom ' where the main window docks its fixed area (a splitter takes no None)
        Public HistoryItems As List(Of String)

        Public ItemsPerPage As Integer
        Public CurrentPage As Integer
        Public PageCount As Integer
        Public ColumnWidth As Integer
        Public RowHeight As Integer
        Public HeaderHeight As Integer
        Public FooterHeight As Integer

        ' Colori standard delle variabili grafiche
        Public HeaderColor As Color
        Public LabelColor As Color
        Public BackColor As Color
        Public ForeColor As Color
        Public SelectionColor As Color
        Public GridColor As Color
        Public AlertColor As Color
        Public HighlightColor As Color

        Public IsTimerRunning As Boolean
        Public StartTicks As Long
        Public StopTicks As Long

        ''' <summary>
        ''' Indexed by the same IDKey as DisplayForms; CanShowDisplay reads both arrays at that
        ''' index, so they must be allocated with matching bounds.
        ''' </summary>
        Public FormStates() As MelriZa.DisplayFormStateClass = {}

        ' Cronometro che conta il tempo trascorso dall'inizio della History (in millesimi di secondo)
        Public FrameTimer As New Stopwatch
        ' Definisce gli aggiornamenti dinamici
        Public ScreenFlags() As Boolean
        Public ColumnInfos(0) As ColumnInfo

        ' Gestione della Finestra Grafica (Di Navigazione)
        Public RefreshTimer As New Stopwatch   ' Watch che indica quanto tempo è passato dall'accensione
        Public LastRefreshTicks As Long
        ''' <summary>
        ''' A new Stopwatch is stopped and reads zero until Start or Restart is called.
        ''' </summary>
        Public ElapsedTimer As New Stopwatch  ' Watch che indica da quanto è inutilizzata la barra di navigazione della pagina
        Public InactivityPeriod As Long                    ' Stabilisce il periodo oltre il quale la navigazione viene considerata inattiva
        Public IsPaused As Boolean
        Public PauseCount As Integer ' Punto corrente nella scrittura della navigazione
        Public PausedTicks As Long

        Public IsMuted As Boolean

        ' Definizione delle variabili per la gestione del Relè
        Public RelayActive As Boolean
        Public StatusText As String
        Public IsConnected As Boolean
        Public IsSaved As Boolean

        ' Definisce il flag che indica l'utilizzo della vista grafica del sistema
        Public UseGraphicView As Boolean
        Public PrintMode As CommunicationCommand

        Public PrintCopies As Integer

        ' Definisce lo stato di sostituzione del pulsante CURSOR LEFT
        Public CursorLeftReplaced As Boolean = False
        ' Definisce lo stato di sostituzione del pulsante CURSOR RIGHT
        Public CursorRightReplaced As Boolean
        ' Gestione LOG
        Public IsUpdating As Boolean

        Public CalibrationData As GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione

        Public IsCalibrating As Boolean
        Public IsOverlay As Boolean

        Public IsTransparent As Boolean

        Public BorderWidth As Short
        Public IsBorderVisible As Boolean
        Public IsTopMost As Boolean
        Public IsResizable As Boolean = False
        Public IsMaximized As Boolean = False
        Public IsMinimized As Boolean = False
        Public SelectedRow As Integer
        Public IsSelectionActive As Boolean
        Public SelectedColumn As Integer
        Public IsDragging As Boolean
        Public DragIndex As Integer
        Public IsHovered As Boolean
        Public HoverIndex As Integer
        Public IsKeyPressed As Boolean
        Public KeyRepeatDelay As Integer
        Public KeyRepeatRate As Integer
        Public IsFullScreen As Boolean
        Public IsLayoutDirty As Boolean

        Public IsAligned As Boolean
        Public IsAutoSize As Boolean
        Public IsSnapToGrid As Boolean
        Public GridSize As Short

        Public ZOrder As Integer
        Public IsLocalized As Boolean
        Public IsHighContrast As Boolean
        Public IsRightToLeft As Boolean
        Public IsKioskMode As Boolean
        Public IsTooltipShown As Boolean

        ' Gestione Antialias
        Public DisplayFont As New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Public AntialiasMode As Short

        Public TitleText As String
        Public FooterText As String
        Public StatusBarText As String
        Public ToolTipText As String
        Public InfoText As String
        Public HelpText As String

        ' Dictionary che gestisce i layout dei sistemi (Solo LAYOUT)
        Public ControlCache As New Dictionary(Of Integer, Dictionary(Of Integer, VallaLin.CtrlWinClass))

        ''' <summary>
        ''' Hiding the caret is cumulative, so each HideCaret needs a matching ShowCaret before the
        ''' caret reappears.
        ''' </summary>
        Public Declare Function HideCaret Lib "user32.dll" (ByVal hWnd As Integer) As Integer
        Public Declare Function ShowCaret Lib "user32.dll" (ByVal hWnd As Integer) As Integer
        Public Declare Function ShutdownBlockReasonCreate Lib "user32.dll" (ByVal hWnd As Long, ByVal pwszReason As Long) As Long
        Public Declare Function ShutdownBlockReasonDestroy Lib "user32.dll" (ByVal hWnd As Long) As Long
        Public Declare Function ShutdownBlockReasonQuery Lib "user32" (ByVal hWnd As Long, ByRef pwszBuff As Long, ByRef pcchBuff As Integer) As Long
        Public Declare Function LoadLibraryA Lib "kernel32" (ByRef lpLibFileName As String) As IntPtr
        Public Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Boolean
        ''' <summary>
        ''' GetSysColor returns a Win32 COLORREF with red in the low byte, so convert it with
        ''' ColorTranslator.FromWin32 rather than Color.FromArgb.
        ''' </summary>
        Public Declare Function GetSysColor Lib "user32" (ByVal nIndex As Integer) As Integer

    End Module
End Namespace
