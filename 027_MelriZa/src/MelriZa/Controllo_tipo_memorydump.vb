' A scalable display control that shows a grid (MyDump) under a title label. Callers read and
' write its geometry, fonts and grid sizes in unscaled units: setters multiply by SizeRatio and
' round to whole pixels, and getters divide by it. The position and height setters also store the
' scaled value in a last* field, and their getters pass that field with the live value to
' CalibrationWindowLoader.SelectSecond. Mouse-wheel events from the grid, the title and the
' control itself all write their delta into AppState.DisplayState.o_Stored_mouse_delta.
Imports ECTSCLibrary.ECTSCModule
Imports LandaVik
Imports IxneLor
Imports VallaLin
Imports ECTDbClassLibrary
Imports RemoteDeviceManagementStartStop
Imports RemoteDeviceManagementInterface
Imports GallaNor
Imports Remotable32AgentStartStop
Imports Remotable32AgentInterface
Imports TalvaLor


Namespace MelriZa
Public Class Controllo_tipo_memorydump
    Implements IDisplayControl


#Region "Costruttore"
    ''' <summary>
    ''' The key is kept only for the CtrlWinKey read-only property, and the ratio is stored before
    ''' any scaled property is used.
    ''' </summary>
    Public Sub New(ByVal IN_ctrlWinKey As String, ByVal SizeRatio As Double)
        ' Chiamata richiesta dalla finestra di progettazione
        InitializeComponent()
        '
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent()
        '
        m_CtrlWinKey = IN_ctrlWinKey
        ' CSng narrows the Double argument to the Single precision used in all the scaling
        ' arithmetic.
        m_SizeRatio = CSng(SizeRatio)
        ' The control starts hidden, and nothing in this class sets Visible back to True.
        Me.Visible = False
    End Sub
#End Region

#Region "variabili interne"
    ''' <summary>
    ''' Taken from the constructor's ratio argument, and every scaled getter divides by it.
    ''' </summary>
    Private m_SizeRatio As Single
    Private m_CtrlWinKey As String

    Public DumpDimensionato As Boolean

    ''' <summary>
    ''' These start at -1 until the matching setter stores an unrounded scaled value in them.
    ''' </summary>
    Private lastleft As Single = -1
    Private lasttop As Single = -1
    Private lastwidth As Single = -1
    Private lastheight As Single = -1

    Private last_MyMemorydumpTitleheight As Single = -1
    Private last_MyLayoutRowStyles0height As Single = -1
#End Region


    ''' <summary>
    ''' All three wheel handlers overwrite the same shared value, so the latest event wins and
    ''' deltas are not summed.
    ''' </summary>
    Private Sub MyDump_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyDump.MouseWheel
        AppState.DisplayState.o_Stored_mouse_delta = e.Delta
    End Sub

    Private Sub MyMemoryDumpTitle_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyMemoryDumpTitle.MouseWheel
        AppState.DisplayState.o_Stored_mouse_delta = e.Delta
    End Sub

    Private Sub Controllo_tipo_memorydump_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        AppState.DisplayState.o_Stored_mouse_delta = e.Delta
    End Sub

    Public Property SizeRatio() As Single Implements MelriZa.IDisplayControl.SizeRatio
        Get
            Return (m_SizeRatio)
        End Get
        Set(ByVal Value As Single)
            m_SizeRatio = Value
        End Set
    End Property

    Public Property ControlLeft() As Single Implements MelriZa.IDisplayControl.ControlLeft
        Get
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(lastleft, Me.Left) / SizeRatio)
        End Get
        Set(ByVal Value As Single)
            ' The unrounded product is cached, while Left gets the rounded integer. For example,
            ' at ratio 1.5 a value of 10.3 stores 15.45 and sets Left to 15.
            lastleft = Value * SizeRatio
            ' Left is assigned only when the rounded pixel value differs, so repeated sets with
            ' the same value leave the control untouched.
            If Me.Left <> CInt(Value * SizeRatio) Then Me.Left = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property ControlTop() As Single Implements MelriZa.IDisplayControl.ControlTop
        Get
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(lasttop, Me.Top) / SizeRatio)
        End Get
        Set(ByVal Value As Single)
            lasttop = Value * SizeRatio
            If Me.Top <> CInt(Value * SizeRatio) Then Me.Top = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property ControlWidth() As Single Implements MelriZa.IDisplayControl.ControlWidth
        Get
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(lastwidth, Me.Width) / SizeRatio)
        End Get
        Set(ByVal Value As Single)
            lastwidth = Value * SizeRatio
            If Me.Width <> CInt(Value * SizeRatio) Then Me.Width = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property ControlHeight() As Single Implements MelriZa.IDisplayControl.ControlHeight
        Get
            Return (ControlConfiguration.CalibrationWindowLoader.SelectSecond(lastheight, Me.Height) / SizeRatio)
        End Get
        Set(ByVal Value As Single)
            lastheight = Value * SizeRatio
            If Me.Height <> CInt(Value * SizeRatio) Then Me.Height = CInt(Value * SizeRatio)
        End Set
    End Property

    Public ReadOnly Property CtrlWinKey() As String
        Get
            Return m_CtrlWinKey
        End Get
    End Property

    Public Property MyMemoryDumpTitleHeight() As Single
        Get
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(last_MyMemorydumpTitleheight, Me.MyMemoryDumpTitle.Height) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            last_MyMemorydumpTitleheight = Value * SizeRatio
            If Me.MyMemoryDumpTitle.Height <> CInt(Value * SizeRatio) Then Me.MyMemoryDumpTitle.Height = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property MyLayoutRowStyles0Height() As Single
        Get
            ' Index 0 requires the layout to have at least one row style.
            Return ControlConfiguration.CalibrationWindowLoader.SelectSecond(last_MyLayoutRowStyles0height, Me.MyLayout.RowStyles(0).Height) / SizeRatio
        End Get
        Set(ByVal Value As Single)
            last_MyLayoutRowStyles0height = Value * SizeRatio
            ' The row style height can hold fractions, but it is always set to a CInt-rounded
            ' value here.
            If Me.MyLayout.RowStyles(0).Height <> CInt(Value * SizeRatio) Then Me.MyLayout.RowStyles(0).Height = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Sub MyTitleFont(ByVal FontParam As Drawing.Font)
        ' The font and the ratio go to ScaleFont before the comparison. The label receives a
        ' FontCopy, not the caller's instance.
        Dialogs.CommonHelpers.ScaleFont(FontParam, m_SizeRatio)
        If Not Dialogs.CommonHelpers.FontsEqual(Me.MyMemoryDumpTitle.Font, FontParam) Then Me.MyMemoryDumpTitle.Font = GallaNor.FontModule.FontCopy(FontParam)
    End Sub

    Public Property MyGridFont() As System.Drawing.Font
        Get
            ' Each read builds a new Font scaled back down. For example, a 12 pt grid font at
            ' ratio 1.5 reads as 8 pt.
            Return New System.Drawing.Font(MyDump.Font.FontFamily, CSng(MyDump.Font.Size / SizeRatio), MyDump.Font.Style)
        End Get
        Set(ByVal Value As System.Drawing.Font)
            Dialogs.CommonHelpers.ScaleFont(Value, m_SizeRatio)
            If Not Dialogs.CommonHelpers.FontsEqual(MyDump.Font, Value) Then
                MyDump.Font = GallaNor.FontModule.FontCopy(Value)
                ' Row height is rescaled from 22 only when the font actually changes. At ratio
                ' 1.25, 27.5 is rounded by CInt to 28.
                MyDump.RowTemplate.Height = CInt(22 * SizeRatio)
            End If
        End Set
    End Property

    Public Property MyFont() As System.Drawing.Font
        Get
            Return New System.Drawing.Font(Me.Font.FontFamily, CSng(Me.Font.Size / SizeRatio), Me.Font.Style)
        End Get
        Set(ByVal Value As System.Drawing.Font)
            Dialogs.CommonHelpers.ScaleFont(Value, m_SizeRatio)
            If Not Dialogs.CommonHelpers.FontsEqual(Me.Font, Value) Then Me.Font = GallaNor.FontModule.FontCopy(Value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the position properties, this has no cached value, so a round trip loses fractions:
    ''' 10.3 at ratio 1.5 becomes 15 pixels and reads back as 10.
    ''' </summary>
    Public Property MyGridColumnHeadersHeight() As Single
        Get
            Return Me.MyDump.ColumnHeadersHeight / SizeRatio
        End Get
        Set(ByVal Value As Single)
            Me.MyDump.ColumnHeadersHeight = CInt(Value * SizeRatio)
        End Set
    End Property

    Public Property MyGridRowHeadersWidth() As Single
        Get
            Return Me.MyDump.RowHeadersWidth / SizeRatio
        End Get
        Set(ByVal Value As Single)
            Me.MyDump.RowHeadersWidth = CInt(Value * SizeRatio)
        End Set
    End Property

    ''' <summary>
    ''' As the Default property, instance(i) reads or sets column i's width. An index outside the
    ''' grid's columns fails in the Columns indexer.
    ''' </summary>
    Default Public Property MyGridColumnWidth(ByVal columnIndex As Integer) As Single
        Get
            Return Me.MyDump.Columns(columnIndex).Width / SizeRatio
        End Get
        Set(ByVal Value As Single)
            Me.MyDump.Columns(columnIndex).Width = CInt(Value * SizeRatio)
        End Set
    End Property

    ''' <summary>
    ''' Row heights are scaled the same way, and rowIndex must name an existing row.
    ''' </summary>
    Public Property MyGridRowHeight(ByVal rowIndex As Integer) As Single
        Get
            Return Me.MyDump.Rows(rowIndex).Height / SizeRatio
        End Get
        Set(ByVal Value As Single)
            Me.MyDump.Rows(rowIndex).Height = CInt(Value * SizeRatio)
        End Set
    End Property

End Class

End Namespace
