Option Strict On

Imports ECTDbClassLibrary

Namespace MelriZa

''' <summary>
''' Questa classe implementa il controllo che visualizza una singolo valore relativo a un potenziometro con dichiarate delle costanti.  
''' </summary>
Partial Public Class Controllo_tipo_potenziometro
    Implements ICloneable
    Implements IDisplayControl
    '----------------------------
    ' Eventi
    '----------------------------
    ' Evento emesso quando cambia la taglia di MySideGrid
    '---------------------------------------------------
    Public Event MySideGridResized()

    Public Delegate Sub MyCursorKeyEventHandler(ByVal k As Integer)

    Public Event MyCursorKey As MyCursorKeyEventHandler

    '----------------------------
    ' Dichiarazioni
    '----------------------------

    ' Proprieta'
    ' vettori per memorizzazione breakpoint 2 3d
    '-------------------------------------------
    Dim BreaK_3d_2_valore() As Double
    Dim BreaK_3d_2_byte_inizio() As Integer

    ' Dichiara variabili per la memorizzazione dei dati da visualizzare in tabella sulla Form
    ' Il vettore Vettore_visualizzato contiene le costanti formattate da visualizzare sullo schermo 
    '------------------------------------------------------------
    Dim Vettore_visualizzato(,) As Integer
    ' Il vettore Vettore_default contiene le costanti relative al default da visualizzare sullo schermo 
    '----------------------------------------
    Dim Vettore_default(,) As Integer

    ' Attributi dell'oggetto
    Dim Past_LeftPos As Single = -1
    ''' <summary>
    ''' Each of these stays -1 until its setter runs. The setter then stores the scaled, unrounded
    ''' value here.
    ''' </summary>
    Dim Past_TopPos As Single = -1
    Dim Past_ctrlWidth As Single = -1
    Dim Past_ctrlHeigth As Single = -1

    Dim Past_ctrlWinKey As String

    Dim Past_MyValueText As String

    Dim PotArrayTypePrivate As Integer
    '-----------------------
    ' State
    '-----------------------
    Public Property Iniziotabella As UInt64
    Public Property DeviceName As String
    Public Property Lastdato1 As String
    Public Property Lastdato2 As String
    Public Property UltimoColoreSfondoEvidenziato As Color
    Public Property NByteSingleValue As Integer
    Public Property UltimaRigaModificata As Integer
    Public Property UltimaColonnaModificata As Integer
    Public Property NumBytesTabella As Integer
    Public Property TabellaCollegatacaricataCorrettamente As Boolean
    '-------------------------------------

#Region "Construction"
    ''' <summary>
    ''' Costruttore del controllo
    ''' </summary>
    Public Sub New(ByVal IN_ctrlWinKey As String, ByVal IN_sizeratio As Single)
        ' SizeRatio is set before anything else because every position, size and font accessor
        ' multiplies or divides by it. A zero ratio would make the getters divide by zero.
        SizeRatio = IN_sizeratio
        Past_ctrlWinKey = IN_ctrlWinKey
        InitializeComponent()
        AddHandler _potValueBox.MouseWheel, AddressOf MyPotValue_MouseWheel
        ' The control is created hidden, so the caller has to set Visible to show it.
        Me.Visible = False

        'Attributes initialization
        Inizializza()
    End Sub
#End Region

#Region "DisplayControl Attributes"
    ''' <summary>
    ''' Controlwinkey (read only)
    ''' </summary>
    Public ReadOnly Property CtrlWinKey As String
        Get
            Return Past_ctrlWinKey
        End Get

    End Property

    ''' <summary>
    ''' Value to visualize
    ''' </summary>
    Public Property MyValueText As String
        Get
            Return Past_MyValueText
        End Get

        Set(ByVal value As String)
            Past_MyValueText = value

            ' The box shows the text with one trailing space, while MyValueText returns it
            ' without. Compare against MyValueText rather than _potValueBox.Text.
            _potValueBox.Text = value + " "

        End Set
    End Property
    '-----------------------------------------------------------------

    ''' <summary>
    ''' 0 se lo vettore è in Word, 1 se lo vettore è in BYTES
    ''' </summary>
    Public Property PotArrayType As Integer
        Get
            Return PotArrayTypePrivate
        End Get
        Set(ByVal value As Integer)
            PotArrayTypePrivate = value
        End Set
    End Property
    '-----------------------------------------------------------------

    ''' <summary>
    ''' Condizione del reference channel 
    ''' </summary>
    Public Property CondizioneReferenceChannel As Integer


    ''' <summary>
    ''' Variable is spanned on equispaced X values.
    ''' </summary>
    Public Property EquiSpaced As Boolean

    ''' <summary>
    ''' /********************************************    
    ''' /* Variable dictionary row values assigned  */
    ''' /********************************************
    ''' </summary>
    Public Property DataRow_FactoryName As String

    Public Property DataRow_OffsetByte As Integer

    Public Property DataRow_Size As Integer

    Public Property DataRow_Signed As Boolean

    Public Property DataRow_Float As Boolean

    Public Property DataRow_Var_Label As String

    Public Property DataRow_Var_Format As String
    ''' <summary>
    ''' Variable scaling.
    ''' </summary>
    Public Property DataRow_Var_ScalingOrFormula As DtbScalingOrFormula
    ''' <summary>
    ''' Variable reference channel     
    ''' /******************************************************** 
    ''' /*                                                      ** 
    ''' /*     reference channel configuration block            **
    ''' /*                                                      !! 
    ''' /*                                                      ** 
    ''' /******************************************************* 
    ''' /* OnTheFly channel name (max 40 chars) */
    ''' </summary>
    Public Property DataRow_ReferenceChannel As TalvaLor.OnTheFlyChannel

    Public Property DataRow_ReferenceChannel_Address As UInt64

    Public Property DataRow_ReferenceChannel_NByteSingleValue As Integer

    ''' <summary>
    ''' MULTI BREAKPOINT 2D BLOCK
    ''' /********************************************************************
    ''' /*            BREAKPOINT LIST  Shared axes based                    *
    ''' /********************************************************************
    ''' Shared axes based
    ''' </summary>
    Public Property SharedAxesBased As Boolean
    ''' <summary>
    ''' breakpoint common name in case of shared axes.
    ''' </summary>
    Public Property BreakPoint1_SA_FactoryName As String
    ''' <summary>
    ''' offset in case of shared axes.
    ''' </summary>
    Public Property BreakPoint1_SA_Offset As Integer
    ''' <summary>
    ''' number of bytes of single value in case of shared axes.
    ''' </summary>
    Public Property BreakPoint1_SA_NbyteSingleValue As Integer

    ''' <summary>
    ''' breakpoint count     
    ''' /***********************************************
    ''' /*   BREAKPOINT CONFIGURATION BLOCK            *
    ''' /***********************************************
    ''' breakpoint user name (max 40 chars)
    ''' </summary>
    Public Property BreakPoint1_Count As Integer
    ''' <summary>
    ''' breakpoint label string
    ''' </summary>
    Public Property BreakPoint1_Label As String
    ''' <summary>
    ''' breakpoint format string 0x0000
    ''' </summary>
    Public Property BreakPoint1_Format As String
    ''' <summary>
    ''' breakpoint scaling name
    ''' </summary>
    Public Property BreakPoint1_ScalingOrFormula As DtbScalingOrFormula

    ''' <summary>
    ''' breakpoint1 reference channel     
    ''' </summary>
    Public Property BreakPoint1_ReferenceChannel As TalvaLor.OnTheFlyChannel

    Public Property BreakPoint1_Signed As Boolean

    ''' <summary>
    ''' breakpoint does exist.
    ''' </summary>
    Public Property BreakPoint2_Exists As Boolean

    ''' <summary>
    ''' breakpoint2 common name in case of shared axes.
    ''' </summary>
    Public Property BreakPoint2_SA_FactoryName As String
    ''' <summary>
    ''' offset in case of shared axes.
    ''' </summary>
    Public Property BreakPoint2_SA_Offset As Integer
    ''' <summary>
    ''' number of bytes of single value in case of shared axes.
    ''' </summary>
    Public Property BreakPoint2_SA_Nbyte As Integer

    ''' <summary>
    ''' breakpoint count 
    ''' </summary>
    Public Property BreakPoint2_Count As Integer

    ''' <summary>
    ''' /********************************************************************
    ''' /*            BREAKPOINT LIST  NOT Shared axes based                    *
    ''' /********************************************************************
    ''' breakpoint user name (max 40 chars)
    ''' breakpoint label string
    ''' </summary>
    Public Property BreakPoint2_Label As String
    ''' <summary>
    ''' breakpoint format string 0x0000
    ''' </summary>
    Public Property BreakPoint2_Format As String
    ''' <summary>
    ''' breakpoint scaling name
    ''' </summary>
    Public Property BreakPoint2_ScalingOrFormula As DtbScalingOrFormula

    Public Property BreakPoint2_ReferenceChannel As TalvaLor.OnTheFlyChannel

    Public Property BreakPoint2_Signed As Boolean
    ''' <summary>
    ''' breakpoint does exist.
    ''' </summary>
    Public Property BreakPoint3_Exists As Boolean

    ''' <summary>
    ''' breakpoint count 
    ''' breakpoint user name (max 40 chars)
    ''' breakpoint label string
    ''' </summary>
    Public Property BreakPoint3_Label As String
    ''' <summary>
    ''' breakpoint format string 0x0000
    ''' </summary>
    Public Property BreakPoint3_Format As String

    Public Property BreakPoint3_ReferenceChannel As TalvaLor.OnTheFlyChannel
    ''' <summary>
    ''' breakpoint scaling name
    ''' </summary>
    Public Property BreakPoint3_ScalingOrFormula As DtbScalingOrFormula

    Public Property BreakPoint3_Signed As Boolean

    ''' <summary>
    ''' /*************************************************************    
    ''' /* Require calibration scalings control check box to display *
    ''' /* related to table.                                         *
    ''' /*************************************************************
    ''' </summary>
    Public Property LimitBasedCalibrationScalings As Boolean

    ''' <summary>
    ''' /**************************************************************
    ''' /* Require limits data control check box to display *
    ''' /* related to table.                                *
    ''' /**************************************************************
    ''' </summary>
    Public Property LimitsData As Boolean
    ''' <summary>
    ''' /*************************************************************    
    ''' /* Require calibration scalings control check box to display *
    ''' /* related to table.                                         *
    ''' /*************************************************************
    ''' </summary>
    Public Property FormulaBasedCalibrationScalings As Boolean

    ''' <summary>
    ''' /**************************************************************
    ''' /* Require formulatext data control check box to display *
    ''' /* related to table.                                *
    ''' /**************************************************************
    ''' </summary>
    Public Property FormulaData As Boolean
    ''' <summary>
    ''' /*******************************************
    ''' /*  Related to 3d matrix related tables    /
    ''' /*******************************************
    ''' numero di breakpoint del 3d corrente
    ''' </summary>
    Public Property Numero_di_break_3d As Integer

    ''' <summary>
    ''' Indice del breakpoint 2 che si sta processando attualmente
    ''' </summary>
    Public Property Bp_3d_corrente As Integer

    ''' <summary>
    ''' True if variable is not saved, but updated in the Controlo in WW
    ''' </summary>
    Public Property Parola_richiesta As Boolean

    ''' <summary>
    ''' contenuto sella casella di testo contenete l'indirizzo    
    ''' </summary>
    Public Property ContenutoCampoPerAperturaMappa As String

    ''' <summary>
    ''' Indirizzo assoluto della WW della tabella selezionata
    ''' </summary>
    Public Property IndirizzoAssolutoWwTabSelezionata As New GallaNor.AddressS

    ''' <summary>
    ''' Length in bytes of recursive update request.
    ''' </summary>
    Public Property POT_ByteUpdateDelay As Long

    ''' <summary>
    ''' This variable is set to the page size in bytes to be requested to the DLL.
    ''' </summary>
    Public Property POT_PageSize As Integer

    ''' <summary>
    '''This variable is set to true if a standard related not WW variable is active and cannot be modified.
    ''' </summary>
    Public Property ReadOnlyCalibration As Boolean
#End Region

#Region "Methods"
    '----------------------------
    'Funzioni e Procedure Membro
    '----------------------------
    ''' <summary>
    ''' ritorna i valori contenuti nella proprietà vettori dimensions
    ''' relativi al vettore visualizzato
    ''' </summary>
    ''' <param name="i">dimensione verticale ripotata dalla funzione chiamante</param>
    ''' <param name="j">dimensione orizzontale ripotata dalla funzione chiamante</param>
    Public Sub Get_vettore_Dimensions(ByRef i As Integer, ByRef j As Integer)
        i = 0
        j = 0

        Try
            ' After Inizializza the array is 1 by 1, so this returns 1 and 1, not 0. The zeros
            ' remain only when the array is Nothing and GetLength throws.
            i = Vettore_visualizzato.GetLength(0)
            j = Vettore_visualizzato.GetLength(1)

        Catch ex As Exception
            ' l'errore capita quando non c'è il vettore

        End Try

    End Sub

    ''' <summary>
    ''' funzione che cancella il vettore e lo rende pronto a riacogliere dati 
    ''' con la dimensione nuova.
    ''' </summary>
    ''' <param name="i">specifica le nuove dimensioni</param>
    ''' <param name="j">specifica le nuove dimensioni</param>
    Public Sub Ridimensiona_vettore_visualizzato(ByVal i As Integer, ByVal j As Integer)

        ' ReDim takes upper bounds, so the lengths are i+1 and j+1.
        ' Ridimensiona_vettore_visualizzato(3, 5) gives a 4 by 6 array. Old values are discarded
        ' and every cell starts at zero.
        ReDim Vettore_visualizzato(i, j)


    End Sub

    ''' <summary>
    ''' funzione che cancella il vettore e lo rende pronto a riacogliere dati 
    ''' con la dimensione nuova.
    ''' </summary>
    ''' <param name="i">specifica le nuove dimensioni</param>
    ''' <param name="j">specifica le nuove dimensioni</param>
    Public Sub Ridimensiona_vettore_default(ByVal i As Integer, ByVal j As Integer)

        ' Same rule as the displayed table: bounds i and j give lengths i+1 and j+1, and all old
        ' defaults are discarded.
        ReDim Vettore_default(i, j)


    End Sub

    '----------------------
    ' Dichiara operazioni sulla tabella con dentro la collection con la struttura virtualizzata completa; serve per la nuova gestione VV senza buffer
    '------------------------------------------------------
    Public Function TabellaGetByte(ByVal Indice As Integer, tabella() As Byte) As Byte

        ' An Indice outside tabella throws IndexOutOfRangeException.
        Return tabella(Indice)

    End Function

    ''' <summary>
    ''' settaggio valore byte in tabella
    ''' </summary>
    Public Sub TabellaLetByte(ByVal Indice As Integer, ByVal VALORE As Byte, ByRef tabella() As Byte)

        ' The write goes into the caller's array itself.
        tabella(Indice) = VALORE

    End Sub

    '----------------------
    ' Dichiara operazioni sul vettore di supporto
    ' in Word
    '------------------------------------------------------
    Public Function Vettore_visualizzato_get(ByVal i As Integer, ByVal j As Integer) As Integer

        ' Indices run from 0 up to the bounds last given to Ridimensiona_vettore_visualizzato,
        ' inclusive.
        Return Vettore_visualizzato(i, j)

    End Function

    ''' <summary>
    ''' settaggio valore nel vettore visualizzato 
    ''' </summary>
    Public Sub Vettore_visualizzato_let(ByVal i As Integer, ByVal j As Integer, ByVal VALORE As Integer)

        Vettore_visualizzato(i, j) = VALORE

    End Sub

    '----------------------
    ' Dichiara operazioni sul vettore di supporto
    ' in Word
    '------------------------------------------------------
    Public Function Vettore_default_get(ByVal i As Integer, ByVal j As Integer) As Integer

        ' Indices run from 0 up to the bounds last given to Ridimensiona_vettore_default,
        ' inclusive.
        Return Vettore_default(i, j)

    End Function

    ''' <summary>
    ''' settaggio valore nel vettore default 
    ''' </summary>
    Public Sub Vettore_default_let(ByVal i As Integer, ByVal j As Integer, ByVal VALORE As Integer)

        Vettore_default(i, j) = VALORE

    End Sub

    ''' <summary>
    ''' valore del breakpoint 2 (caso dei 3d) valore decimal (vedi soprastante!!!)
    ''' il valore corrispondente alla variabile iniziotabella.
    ''' </summary>
    Public Function Get_break_3d_valore(ByVal Indice As Integer) As Double

        ' Reading does not grow the array. An Indice past the highest one written throws
        ' IndexOutOfRangeException.
        Return BreaK_3d_2_valore(Indice)

    End Function

    ''' <summary>
    ''' setta il valore del breakpoint 2 (caso dei 3d) valore decimal 
    ''' </summary>
    Public Sub Let_break_3d_valore(ByVal Indice As Integer, ByVal VALORE As Double)

        If UBound(BreaK_3d_2_valore) < Indice Then

            ' Grows to exactly Indice, keeping existing entries and filling new ones with zero.
            ' Writing indices in rising order reallocates on every step. A negative Indice throws.
            ReDim Preserve BreaK_3d_2_valore(Indice)

        End If

        BreaK_3d_2_valore(Indice) = VALORE

    End Sub

    ''' <summary>
    ''' byte di inizio del breakpoint 2 (caso dei 3d)
    ''' </summary>
    Public Function Get_break_3d_byte_inizio(ByVal Indice As Integer) As Integer

        ' Reading does not grow the array. An Indice past the highest one written throws.
        Return BreaK_3d_2_byte_inizio(Indice)

    End Function

    ''' <summary>
    ''' setta il byte di inizio del breakpoint 2 (caso dei 3d)
    ''' </summary>
    Public Sub Let_break_3d_byte_inizio(ByVal Indice As Integer, ByVal byte_inizio As Integer)

        If UBound(BreaK_3d_2_byte_inizio) < Indice Then

            ' Grows to exactly Indice, keeping existing start bytes and filling new slots with
            ' zero.
            ReDim Preserve BreaK_3d_2_byte_inizio(Indice)

        End If

        BreaK_3d_2_byte_inizio(Indice) = byte_inizio

    End Sub

    ''' <summary>
    ''' Inizializzazione degli attributi
    ''' </summary>
    Sub Inizializza()
        '--------------------------------
        'Attributes initialization
        'Warning hidden variables and property should be initialized in one way
        'otherwise you can have differente results
        '--------------------------------
        CondizioneReferenceChannel = 0
        ' Each breakpoint array starts with one element, so UBound in the Let_break_3d_ setters
        ' starts at 0 and never meets a Nothing array.
        ReDim BreaK_3d_2_byte_inizio(0)
        ReDim BreaK_3d_2_valore(0)

        ' Both tables start as 1 by 1 zero arrays rather than Nothing.
        ReDim Vettore_visualizzato(0, 0)
        ReDim Vettore_default(0, 0)

        TabellaCollegatacaricataCorrettamente = False
        NByteSingleValue = 0
        Iniziotabella = 0
        DeviceName = ""
        NumBytesTabella = 0
        UltimaRigaModificata = 0
        UltimaColonnaModificata = 0
        UltimoColoreSfondoEvidenziato = Color.Black
        Lastdato1 = ""
        Lastdato2 = ""
        PotArrayType = 0
        Numero_di_break_3d = 0

        Bp_3d_corrente = 0

        ' ServerNodes must already have an entry at index 0 when the control is constructed. All
        ' four reference channels are built on that same ECTCommObj.
        DataRow_ReferenceChannel = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
        DataRow_ReferenceChannel_Address = 0
        DataRow_ReferenceChannel_NByteSingleValue = 0

        DataRow_Var_ScalingOrFormula = New DtbScalingOrFormula

        BreakPoint1_ReferenceChannel = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
        BreakPoint1_ScalingOrFormula = New DtbScalingOrFormula

        BreakPoint2_ReferenceChannel = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
        BreakPoint2_ScalingOrFormula = New DtbScalingOrFormula

        BreakPoint3_ReferenceChannel = New TalvaLor.OnTheFlyChannel(App.Devices.MdiController.ServerNodes(0).ECTCommObj)
        BreakPoint3_ScalingOrFormula = New DtbScalingOrFormula


    End Sub ' inizializza

    ''' <summary>
    ''' Attributes cloning
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim cloned As Controllo_tipo_potenziometro

        ' MemberwiseClone copies field references only. Every field not reassigned below refers to
        ' the same object in the clone and in the original.
        cloned = DirectCast(MemberwiseClone(), Controllo_tipo_potenziometro)

        ' These lines give the clone its own copies of the breakpoint and table arrays.
        cloned.BreaK_3d_2_valore = DirectCast(BreaK_3d_2_valore.Clone, Double())
        cloned.BreaK_3d_2_byte_inizio = DirectCast(BreaK_3d_2_byte_inizio.Clone, Integer())

        cloned.Vettore_visualizzato = DirectCast(Vettore_visualizzato.Clone, Integer(,))
        cloned.Vettore_default = DirectCast(Vettore_default.Clone, Integer(,))

        ' The scalings and reference channels are replaced with their own Clone results, instead
        ' of the references MemberwiseClone left in place.
        cloned.DataRow_Var_ScalingOrFormula = DirectCast(DataRow_Var_ScalingOrFormula.Clone, DtbScalingOrFormula)

        cloned.DataRow_ReferenceChannel = DirectCast(DataRow_ReferenceChannel.Clone, TalvaLor.OnTheFlyChannel)

        cloned.BreakPoint1_ReferenceChannel = DirectCast(BreakPoint1_ReferenceChannel.Clone, TalvaLor.OnTheFlyChannel)
        cloned.BreakPoint1_ScalingOrFormula = DirectCast(BreakPoint1_ScalingOrFormula.Clone, DtbScalingOrFormula)

        cloned.BreakPoint2_ReferenceChannel = DirectCast(BreakPoint2_ReferenceChannel.Clone, TalvaLor.OnTheFlyChannel)
        cloned.BreakPoint2_ScalingOrFormula = DirectCast(BreakPoint2_ScalingOrFormula.Clone, DtbScalingOrFormula)

        cloned.BreakPoint3_ReferenceChannel = DirectCast(BreakPoint3_ReferenceChannel.Clone, TalvaLor.OnTheFlyChannel)
        cloned.BreakPoint3_ScalingOrFormula = DirectCast(BreakPoint3_ScalingOrFormula.Clone, DtbScalingOrFormula)

        Return cloned
    End Function

#End Region
#Region "Resizing functions"

    ''' <summary>
    ''' SizeRatio is the k factor to keep the control size proportional 
    ''' at runtime change.
    ''' </summary>
    Public Property SizeRatio As Single Implements MelriZa.IDisplayControl.SizeRatio

    ''' <summary>
    ''' Position and size attributes
    ''' </summary>
    ''' <remarks>Overrides control size to control SizeRatio feature</remarks>
    Public Property ControlLeft() As Single Implements MelriZa.IDisplayControl.ControlLeft
        Get
            ' Reads back in unscaled units by dividing by SizeRatio, so SizeRatio must not be
            ' zero.
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(Past_LeftPos, Left) / SizeRatio
        End Get
        Set(ByVal value As Single)
            ' Past_LeftPos keeps the unrounded scaled value, while Left gets it rounded by CInt,
            ' which rounds halves to even. With SizeRatio 1.5 and value 7, Past_LeftPos is 10.5
            ' and Left becomes 10.
            Past_LeftPos = value * SizeRatio
            If Not Left = CInt(value * SizeRatio) Then Left = CInt(value * SizeRatio)
        End Set
    End Property

    Public Property ControlTop() As Single Implements MelriZa.IDisplayControl.ControlTop
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(Past_TopPos, Top) / SizeRatio
        End Get
        Set(ByVal value As Single)
            ' Same scaling as ControlLeft: Past_TopPos keeps value times SizeRatio unrounded, and
            ' Top gets it rounded.
            Past_TopPos = value * SizeRatio
            If Not Top = CInt(value * SizeRatio) Then Top = CInt(value * SizeRatio)
        End Set
    End Property

    Public Property ControlWidth() As Single Implements MelriZa.IDisplayControl.ControlWidth
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(Past_ctrlWidth, Width) / SizeRatio
        End Get
        Set(ByVal value As Single)
            ' Past_ctrlWidth keeps the unrounded scaled width, and Width gets the rounded pixel
            ' value.
            Past_ctrlWidth = value * SizeRatio
            If Not Width = CInt(value * SizeRatio) Then Width = CInt(value * SizeRatio)
        End Set
    End Property

    Public Property ControlHeight() As Single Implements MelriZa.IDisplayControl.ControlHeight
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(Past_ctrlHeigth, Height) / SizeRatio
        End Get
        Set(ByVal value As Single)
            ' Past_ctrlHeigth keeps the unrounded scaled height, and Height gets the rounded pixel
            ' value.
            Past_ctrlHeigth = value * SizeRatio
            If Not Height = CInt(value * SizeRatio) Then Height = CInt(value * SizeRatio)
        End Set
    End Property
#End Region

#Region "Events Handlers section"

    ''' <summary>
    ''' Propagates the MySideGrid Resized event to the containing class
    ''' </summary>
    Private Sub MyLayout_Resize(sender As Object, e As EventArgs) Handles MySideGrid.Resize
        ' Raised for each Resize of MySideGrid, not of MyLayout.
        RaiseEvent MySideGridResized()
    End Sub

    ''' <summary>
    ''' Gives the focus to the cursor gauge on Enter() event on the other cell controls. 
    ''' </summary>
    Private Sub MyCursorLayout_Enter(sender As Object, e As EventArgs) Handles MyCursorLayout.Enter
        ' Focus is moved to the gauge so that keys pressed after tabbing into a layout or the
        ' title reach MyCursor.
        MyCursor.Focus()
    End Sub

    Private Sub MyLayout_Enter(sender As Object, e As EventArgs) Handles MyLayout.Enter
        MyCursor.Focus()
    End Sub


    Private Sub MyPotTitle_Enter(sender As Object, e As EventArgs) Handles MyPotTitle.Enter
        MyCursor.Focus()
    End Sub


    Private Sub MyCursor_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyCursor.MouseWheel
        Dim movement As Integer = e.Delta
        ' Stores the raw wheel delta, usually 120 per notch. One notch up gives 120 and one notch
        ' down gives -120. The value is not accumulated.
        AppState.DisplayState.KbWheelVarValueByOneChar = movement
    End Sub

    Private Sub MyPotTitle_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyPotTitle.MouseWheel
        ' Same raw delta as the gauge handler, so a wheel step over the title acts like one over
        ' the gauge.
        Dim movement As Integer = e.Delta
        AppState.DisplayState.KbWheelVarValueByOneChar = movement
    End Sub

    Private Sub MyPotValue_MouseWheel(sender As Object, e As MouseEventArgs)
        Dim movement As Integer = e.Delta
        AppState.DisplayState.KbWheelVarValueByOneChar = movement
    End Sub

    Private Sub MySideGrid_MouseWheel(sender As Object, e As MouseEventArgs) Handles MySideGrid.MouseWheel
        Dim movement As Integer = e.Delta
        AppState.DisplayState.KbWheelVarValueByOneChar = movement
        ' DirectCast throws if the arguments are a plain MouseEventArgs; Windows Forms passes
        ' HandledMouseEventArgs for wheel events. Setting Handled keeps the grid from scrolling
        ' its rows on the same step.
        Dim EhandledArg As HandledMouseEventArgs = DirectCast(e, HandledMouseEventArgs)
        EhandledArg.Handled = True
    End Sub


    Private Sub MyPotTitleLayout_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyCursorLayout.MouseWheel
        Dim movement As Integer = e.Delta
        ' Same raw delta as the gauge handler.
        AppState.DisplayState.KbWheelVarValueByOneChar = movement
    End Sub


    Private Sub MyLayout_MouseWheel(sender As Object, e As MouseEventArgs) Handles MyLayout.MouseWheel
        Dim movement As Integer = e.Delta
        ' Same raw delta as the gauge handler.
        AppState.DisplayState.KbWheelVarValueByOneChar = movement
    End Sub


    ''' <summary>
    ''' Imposta il font del titolo, scalato secondo SizeRatio.
    ''' </summary>
    Public Sub MyTitleFont(ByVal FontParam As Font)
        ' FontParam is compared after ScaleFont, and the title font is assigned only when it
        ' differs.
        Dialogs.CommonHelpers.ScaleFont(FontParam, SizeRatio)
        If Not Dialogs.CommonHelpers.FontsEqual(MyPotTitle.Font, FontParam) Then
            MyPotTitle.Font = GallaNor.FontModule.FontCopy(FontParam)
        End If
    End Sub

    ''' <summary>
    ''' Imposta il font del valore, scalato secondo SizeRatio.
    ''' </summary>
    Public Sub MyValueFont(ByVal FontParam As Font)
        ' Same order as MyTitleFont: scale first, then assign only if the font differs.
        Dialogs.CommonHelpers.ScaleFont(FontParam, SizeRatio)
        If Not Dialogs.CommonHelpers.FontsEqual(_potValueBox.Font, FontParam) Then
            _potValueBox.Font = GallaNor.FontModule.FontCopy(FontParam)
        End If
    End Sub
#End Region

#Region "SideGrid"

#Region "MySideGrid Properties"
    ''' <summary>
    ''' Font
    ''' </summary>
    ''' <returns>Font</returns>
    Friend Function GetSideGridFont() As Font
        ' Reverses the scaling applied in SetSideGridFont. A 9-point grid font with SizeRatio 1.5
        ' comes back as 6 points. Each call creates a new Font that the caller owns.
        Return New Font(MySideGrid.Font.FontFamily, MySideGrid.Font.Size / SizeRatio, MySideGrid.Font.Style)
    End Function

    Friend Sub SetSideGridFont(ByVal value As Font)
        ' Scaled before the comparison, so the grid's current font is compared with the scaled
        ' size.
        Dialogs.CommonHelpers.ScaleFont(value, SizeRatio)
        If Not Dialogs.CommonHelpers.FontsEqual(MySideGrid.Font, value) Then
            MySideGrid.Font = GallaNor.FontModule.FontCopy(value)
        End If
    End Sub
    ''' <summary>
    ''' ColumHeadersHeight.
    ''' </summary>
    ''' <value>Height.</value>
    ''' <returns>Height</returns>
    Public Property MySideGridColumHeadersHeight() As Integer
        Get
            ' The Integer divided by the Single gives a Single, and CInt of a division by zero
            ' overflows, so SizeRatio must be nonzero. A header height of 10 with SizeRatio 1.5
            ' reads back as 7.
            Return CInt(MySideGrid.ColumnHeadersHeight / SizeRatio)
        End Get
        Set(ByVal value As Integer)
            If Not MySideGrid.ColumnHeadersHeight = CInt(value * SizeRatio) Then
                MySideGrid.ColumnHeadersHeight = CInt(value * SizeRatio)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Column width (it's not RowHeadersWidth)
    ''' </summary>
    ''' <returns>Width</returns>
    Friend Function GetSideGridColumnWidth(columnIndex As Integer) As Single
        ' Returns a Single, so a width of 10 pixels with SizeRatio 1.5 reads back as about 6.67
        ' rather than a whole number.
        Return MySideGrid.Columns(columnIndex).Width / SizeRatio
    End Function

    Friend Sub SetSideGridColumnWidth(columnIndex As Integer, ByVal value As Single)
        If Not MySideGrid.Columns(columnIndex).Width = CInt(value * SizeRatio) Then
            MySideGrid.Columns(columnIndex).Width = CInt(value * SizeRatio)
        End If
    End Sub

    ''' <summary>
    ''' Height.
    ''' </summary>
    ''' <returns>Height</returns>
    Friend Function GetSideGridRowHeight(rowIndex As Integer) As Single
        ' Returns a Single. A row height of 15 with SizeRatio 1.5 reads back as 10.
        Return MySideGrid.Rows(rowIndex).Height / SizeRatio
    End Function

    Friend Sub SetSideGridRowHeight(rowIndex As Integer, ByVal value As Single)
        If Not MySideGrid.Rows(rowIndex).Height = CInt(value * SizeRatio) Then
            MySideGrid.Rows(rowIndex).Height = CInt(value * SizeRatio)
        End If
    End Sub

    ''' <summary>
    ''' Height.
    ''' </summary>
    ''' <value>Height.</value>
    ''' <returns>Height</returns>
    Public Property MySideGridHeight() As Integer
        Get
            ' CInt rounds the unscaled height. A grid height of 10 with SizeRatio 1.5 reads back
            ' as 7.
            Return CInt(MySideGrid.Height / SizeRatio)
        End Get
        Set(ByVal value As Integer)
            If Not MySideGrid.Height = CInt(value * SizeRatio) Then
                MySideGrid.Height = CInt(value * SizeRatio)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stays -1 until SetSideGridRowHeadersWidth runs.
    ''' </summary>
    Private Past_SideGridRowHeadersWidth As Single = -1
    ''' <summary>
    ''' RowHeadersWidth.
    ''' </summary>
    ''' <returns>Width</returns>
    Friend Function GetSideGridRowHeadersWidth() As Single
        Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(Past_SideGridRowHeadersWidth, MySideGrid.RowHeadersWidth) / SizeRatio
    End Function

    Friend Sub SetSideGridRowHeadersWidth(ByVal value As Single)
        ' Keeps the unrounded scaled width, while the grid gets the rounded one. With value 7 and
        ' SizeRatio 1.5 these are 10.5 and 10.
        Past_SideGridRowHeadersWidth = value * SizeRatio
        If Not MySideGrid.RowHeadersWidth = CInt(value * SizeRatio) Then
            MySideGrid.RowHeadersWidth = CInt(value * SizeRatio)
        End If
    End Sub

#End Region

#End Region

#Region "Layout TableLayoutPanel"

    ''' <summary>
    ''' Stays -1 until SetMainLayoutWidth runs.
    ''' </summary>
    Private Past_LayoutWidth As Single = -1

    ''' <summary>
    ''' Width of MyLayout.
    ''' </summary>
    ''' <returns>Width</returns>
    Friend Function GetMainLayoutWidth() As Single
        Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(Past_LayoutWidth, MyLayout.Width) / SizeRatio
    End Function

    Friend Sub SetMainLayoutWidth(ByVal value As Single)
        ' Keeps the unrounded scaled width, while MyLayout.Width gets the rounded pixel value.
        Past_LayoutWidth = value * SizeRatio
        If Not MyLayout.Width = CInt(value * SizeRatio) Then
            MyLayout.Width = CInt(value * SizeRatio)
        End If
    End Sub

    ''' <summary>
    ''' Width of a MyLayout column style.
    ''' </summary>
    ''' <returns>Width</returns>
    Friend Function GetMainLayoutColumnStyleWidth(columnstyleIndex As Integer) As Single
        Return MyLayout.ColumnStyles(columnstyleIndex).Width / SizeRatio
    End Function

    Friend Sub SetMainLayoutColumnStyleWidth(columnstyleIndex As Integer, ByVal value As Single)
        ' Index 0 is the absolute 39-pixel gauge column. Index 1 is the percent column holding the
        ' side grid, whose Width is a percentage rather than pixels.
        If Not MyLayout.ColumnStyles(columnstyleIndex).Width = CInt(value * SizeRatio) Then
            MyLayout.ColumnStyles(columnstyleIndex).Width = CInt(value * SizeRatio)
        End If
    End Sub

    ''' <summary>
    ''' Height of a MyCursorLayout row style.
    ''' </summary>
    ''' <returns>Height</returns>
    Friend Function GetCursorLayoutRowStyleHeight(rowStyleIndex As Integer) As Single
        Return MyCursorLayout.RowStyles(rowStyleIndex).Height / SizeRatio
    End Function

    Friend Sub SetCursorLayoutRowStyleHeight(rowStyleIndex As Integer, ByVal value As Single)
        ' Indices 0 and 2 are the absolute 20-pixel rows of the title and the value box. Index 1
        ' is the percent row of the gauge.
        If Not MyCursorLayout.RowStyles(rowStyleIndex).Height = CInt(value * SizeRatio) Then
            MyCursorLayout.RowStyles(rowStyleIndex).Height = CInt(value * SizeRatio)
        End If
    End Sub
#End Region

End Class
End Namespace
