' Builds two toolbars and a menu strip for the calibration-array grid control, then turns grid
' events (click, cell enter, double-click, mouse down, scroll) into chart refreshes and value
' editing. Each toolbar button is created hidden and named "BUTTONnn". The shown or enabled state
' each caller asks for is also kept in the item's Tag as a ToolbarItemAuxInfo, because
' ToolStripItem.Visible reads False while the item's strip is hidden. Double-click editing runs a
' fixed sequence: prepare the grid, check that the data is ready, initialise the shared
' CalibrationEditor, run its key filter and, on success, copy the modified bytes back and rebuild
' the table. Copy and paste convert between the grid's "." and the locale decimal separator.
Imports ECTCommResources
Imports ECTDbClassResources
Imports ECTDbClassLibrary
Imports LorneDor
Imports TalvaLor
Imports GallaNor
Imports GallaNor.ScaleConverter
Imports TorriRix
Imports ECTSCLibrary
Imports DevComponents.DotNetBar.Charting
Imports DevComponents.DotNetBar
Imports ECTDbClassLibrary.ECT_DB_LIB_Lib
Imports GallaNor.EvneZa
Imports App.Devices
Imports AppState
Imports ToolStripHighlighting

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' When True, the CellEnter handler returns before it changes the extern indexes, refreshes the
    ''' chart or reconfigures the strip, so code can move the current cell without those side
    ''' effects.
    ''' </summary>
    Private _suppressCellEnter As Boolean

    ''' <summary>
    ''' Items are added in a fixed order, and each number in cont becomes a button name through
    ''' CreateToolbarButton: 1 gives "BUTTON01" and 201 gives "BUTTON201". Every button created here
    ''' starts hidden, with that state also stored in its Tag. Only ToolStripVettore is cleared
    ''' first, while ToolStripOnLine and MenuStrip2d are only appended to.
    ''' </summary>
    Private Sub BuildToolbars()
        ToolStripVettore.Items.Clear()

        Dim cont = 1
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 2
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 3
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 10
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 11
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 12
        ' Buttons 12 to 14 get an explicit localized tooltip, and CreateToolbarButton then uses it
        ' in place of the menu text.
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont, MdiController.GetLocalizedText("CalibrationArrayControl", "BUTTON12_TOOLTIP", Nothing)))

        cont = 13
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont, MdiController.GetLocalizedText("CalibrationArrayControl", "BUTTON13_TOOLTIP", Nothing)))

        cont = 14
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont, MdiController.GetLocalizedText("CalibrationArrayControl", "BUTTON14_TOOLTIP", Nothing)))


        ' ToolStripOnLine receives buttons 23, 20 and 201 in that order. Button 20 lies in the 15
        ' to 20 range, so it shows text instead of taking an image index.
        cont = 23
        ToolStripOnLine.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 20
        ToolStripOnLine.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 201
        ToolStripOnLine.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))
        ' The lookup by "BUTTON201" works because CreateToolbarButton keeps all three digits of a
        ' three-digit number. The image is set here because the image index given to this button
        ' would be 200.
        ToolStripOnLine.Items("BUTTON201").Image = My.Resources.follow16

        ' The highlight follows DisplayState.TickCount: it is removed when the count is zero and
        ' applied otherwise.
        If DisplayState.TickCount = 0 Then
            ToolStripHighlighter.RemoveHighlight(ToolStripOnLine.Items("BUTTON201"))
        Else
            ToolStripHighlighter.ApplyHighlight(ToolStripOnLine.Items("BUTTON201"))
        End If

        ' Three groups follow, each made of a separator, a caption label and a value label, for
        ' the horizontal value, the vertical value and the related channel. All start hidden and
        ' can be found only by their Name, so any code that shows or fills them must use exactly
        ' these names.
        Dim Separator As ToolStripSeparator

        Separator = New ToolStripSeparator With {
         .Name = "HorizontalValueSeparator",
         .Visible = False
        }
        ToolStripOnLine.Items.Add(Separator)

        Dim Label As System.Windows.Forms.ToolStripLabel

        Label = New ToolStripLabel("") With {
            .Name = "HorizontalValueLabel",
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Visible = False
            }
        ToolStripOnLine.Items.Add(Label)

        ' The value label turns AutoSize off and uses a fixed 70-pixel width, so the strip keeps
        ' its layout as the text changes. The bold font is built from this control's own font
        ' family and size.
        Label = New ToolStripLabel("") With {
            .Name = "HorizontalValue",
            .BackColor = Color.White,
            .Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte)),
            .AutoSize = False,
            .Width = 70,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Visible = False
            }
        ToolStripOnLine.Items.Add(Label)


        Separator = New ToolStripSeparator With {
         .Name = "VerticalValueSeparator",
         .Visible = False
        }
        ToolStripOnLine.Items.Add(Separator)


        Label = New ToolStripLabel("") With {
            .Name = "VerticalValueLabel",
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Visible = False
            }
        ToolStripOnLine.Items.Add(Label)

        Label = New ToolStripLabel("") With {
            .Name = "VerticalValue",
            .BackColor = Color.White,
            .Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte)),
            .AutoSize = False,
            .Width = 70,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Visible = False
            }
        ToolStripOnLine.Items.Add(Label)

        Separator = New ToolStripSeparator With {
         .Name = "RelatedChannelSeparator",
         .Visible = False
        }
        ToolStripOnLine.Items.Add(Separator)

        Label = New ToolStripLabel("") With {
            .Name = "RelatedChannelLabel",
            .DisplayStyle = ToolStripItemDisplayStyle.Text,
            .AutoSize = True,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Visible = False
            }
        ToolStripOnLine.Items.Add(Label)

        ' This value label uses SystemColors.Window, while the horizontal and vertical value
        ' labels use Color.White.
        Label = New ToolStripLabel("") With {
            .Name = "RelatedChannelValue",
            .BackColor = SystemColors.Window,
            .Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte)),
            .AutoSize = False,
            .Width = 70,
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter,
            .Visible = False
            }
        ToolStripOnLine.Items.Add(Label)

        ' -----------------------------------------------------------------
        'vettore
        ' -----------------------------------------------------------------
        cont = 21
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))
        cont = 22
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        ' The separator gets its name after being added, through its index (Count - 1). It is
        ' hidden through SetToolbarItemVisibility so that its Tag also records the hidden state.
        Dim SEPARATOREMODIFICHE As New ToolStripSeparator()
        ToolStripVettore.Items.Add(SEPARATOREMODIFICHE)
        Dim idx = ToolStripVettore.Items.Count - 1
        ToolStripVettore.Items(idx).Name = "SEPARATOREMODIFICHE"
        SetToolbarItemVisibility(ToolStripVettore.Items(idx), False)

        cont = 8
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 9
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        cont = 24
        ToolStripVettore.Items.Add(Me.CreateToolbarButton("CalibrationArrayControl", cont))

        ' index starts at 0. AddMenuButton overwrites it ByRef with the position of each newly
        ' added menu item, and nothing here reads it afterwards.
        Dim index As New Integer

        ' Menu buttons 15 to 19 and 32 go to MenuStrip2d as hidden text items, named with two
        ' digits, such as "BUTTON15".
        cont = 15
        Me.AddMenuButton("CalibrationArrayControl", cont, index)

        cont = 16
        Me.AddMenuButton("CalibrationArrayControl", cont, index)

        cont = 17
        Me.AddMenuButton("CalibrationArrayControl", cont, index)

        cont = 18
        Me.AddMenuButton("CalibrationArrayControl", cont, index)

        cont = 19
        Me.AddMenuButton("CalibrationArrayControl", cont, index)

        cont = 32
        Me.AddMenuButton("CalibrationArrayControl", cont, index)

        ' BUTTON32 is added as text by AddMenuButton, and these lines switch it to an image only.
        Me.MenuStrip2d.Items("BUTTON32").DisplayStyle = ToolStripItemDisplayStyle.Image
        Me.MenuStrip2d.Items("BUTTON32").Image = My.Resources.colori

        ' Each of the three input boxes (direct value, absolute correction and percentage
        ' correction) gets a fixed 50-pixel width, a localized tooltip and its own KeyPress
        ' handler. The same three boxes are later passed to CalibrationEditor.Grid_key_filter when
        ' a cell is double-clicked.
        Me.Valore_input_diretto.AutoSize = False
        Me.Valore_input_diretto.Width = 50
        Me.Valore_input_diretto.BorderStyle = BorderStyle.FixedSingle
        Me.Valore_input_diretto.ToolTipText = MdiController.GetLocalizedText("frmWinEditor", "BUTTON27", Nothing)
        AddHandler Valore_input_diretto.KeyPress, AddressOf OnGridKeyPress

        ' Each box is preceded by its separator, and the two correction boxes are followed by
        ' their caption label, so the order of these Add calls sets the order on the strip.
        Me.ToolStripVettore.Items.Add(Me.Valore_input_diretto_separatore)
        Me.ToolStripVettore.Items.Add(Me.Valore_input_diretto)

        Me.correzione_assoluta_valore.AutoSize = False
        Me.correzione_assoluta_valore.Width = 50
        Me.correzione_assoluta_valore.BorderStyle = BorderStyle.FixedSingle
        Me.correzione_assoluta_valore.ToolTipText = MdiController.GetLocalizedText("frmWinEditor", "BUTTON28", Nothing)
        AddHandler correzione_assoluta_valore.KeyPress, AddressOf OnAbsoluteKeyPress
        Me.ToolStripVettore.Items.Add(Me.correzione_assoluta_valore_separatore)
        Me.ToolStripVettore.Items.Add(Me.correzione_assoluta_valore)
        Me.ToolStripVettore.Items.Add(Me.correzione_assoluta_valore_etichetta)

        Me.correzione_percentuale_valore.AutoSize = False
        Me.correzione_percentuale_valore.Width = 50
        Me.correzione_percentuale_valore.BorderStyle = BorderStyle.FixedSingle
        Me.correzione_percentuale_valore.ToolTipText = MdiController.GetLocalizedText("frmWinEditor", "BUTTON29", Nothing)
        AddHandler correzione_percentuale_valore.KeyPress, AddressOf OnPercentageKeyPress

        Me.ToolStripVettore.Items.Add(Me.correzione_percentuale_valore_separatore)
        Me.ToolStripVettore.Items.Add(Me.correzione_percentuale_valore)
        Me.ToolStripVettore.Items.Add(Me.correzione_percentuale_valore_etichetta)

        ' ---------------------------------------------
        ' piccole modifiche sulle tooltip
        ' ---------------------------------------------
        Dim SuperToolTip1 As New DevComponents.DotNetBar.SuperTooltipInfo With {
            .Color = CType(12, DevComponents.DotNetBar.eTooltipColor),
            .BodyText = MdiController.GetLocalizedText("ToolTip", "ALIGN_VERTICALLY_3D_CHART", Nothing)
            }
        ' The two 3D-chart alignment buttons get DotNetBar super tooltips with localized body
        ' text, attached through the control's tooltip provider.
        Me.GetTooltip().SetSuperTooltip(Me.ButtonALV, SuperToolTip1)
        Dim SuperToolTip2 As New DevComponents.DotNetBar.SuperTooltipInfo With {
            .Color = CType(12, DevComponents.DotNetBar.eTooltipColor),
            .BodyText = MdiController.GetLocalizedText("ToolTip", "ALIGN_HORIZONTALLY_3D_CHART", Nothing)
            }
        Me.GetTooltip().SetSuperTooltip(Me.ButtonALH, SuperToolTip2)

    End Sub

    ''' <summary>
    ''' The structure is stored boxed in ToolStripItem.Tag, so each setter reads a copy, changes one
    ''' field and writes the whole copy back. Without that write-back the change would be lost.
    ''' </summary>
    Private Structure ToolbarItemAuxInfo
        Public Visible As Boolean
        Public Enabled As Boolean
    End Structure
    ''' <summary>
    ''' Keeps the Enabled value already stored in the Tag and updates only Visible. The item must
    ''' not be Nothing, and a Tag that holds any other type makes the CType cast fail.
    ''' </summary>
    Public Sub SetToolbarItemVisibility(ByVal ToolstripItemVariable As ToolStripItem, ByVal Visible As Boolean)
        Dim CurrentAuxInfo As ToolbarItemAuxInfo = If(ToolstripItemVariable.Tag Is Nothing, New ToolbarItemAuxInfo, CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo))
        CurrentAuxInfo.Visible = Visible
        ToolstripItemVariable.Tag = CurrentAuxInfo
        ToolstripItemVariable.Visible = Visible
    End Sub
    ''' <summary>
    ''' Returns the visibility most recently recorded for the item, not its live Visible property. A
    ''' Nothing item, or an item whose Tag was never set, gives False.
    ''' </summary>
    Public Function GetToolbarItemVisibility(ByVal ToolstripItemVariable As ToolStripItem) As Boolean
        Dim Result As Boolean = False
        If ToolstripItemVariable Is Nothing Then Return Result
        Dim CurrentAuxInfo As ToolbarItemAuxInfo = If(ToolstripItemVariable.Tag Is Nothing, New ToolbarItemAuxInfo, CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo))
        Result = CurrentAuxInfo.Visible
        Return Result
    End Function

    ''' <summary>
    ''' Mirrors SetToolbarItemVisibility for the Enabled flag, keeping the stored Visible value
    ''' unchanged.
    ''' </summary>
    Public Sub SetToolbarItemEnable(ByVal ToolstripItemVariable As ToolStripItem, ByVal Enabled As Boolean)
        Dim CurrentAuxInfo As ToolbarItemAuxInfo = If(ToolstripItemVariable.Tag Is Nothing, New ToolbarItemAuxInfo, CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo))
        CurrentAuxInfo.Enabled = Enabled
        ToolstripItemVariable.Tag = CurrentAuxInfo
        ToolstripItemVariable.Enabled = Enabled
    End Sub
    ''' <summary>
    ''' An item whose Tag was never set reports False even if it is actually enabled. Unlike the
    ''' visibility getter, this one has no Nothing check, so the caller must pass an item.
    ''' </summary>
    Public Function GetToolbarItemEnable(ByVal ToolstripItemVariable As ToolStripItem) As Boolean
        Dim Result As Boolean
        Dim CurrentAuxInfo As ToolbarItemAuxInfo = If(ToolstripItemVariable.Tag Is Nothing, New ToolbarItemAuxInfo, CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo))
        Result = CurrentAuxInfo.Enabled
        Return Result
    End Function

    ''' <summary>
    ''' Scans the strip's items in order and returns the first one whose Name equals tsiName, or
    ''' Nothing if none match.
    ''' </summary>
    Public Function GetTooStripItemFromName(ByVal ts As ToolStrip, ByVal tsiName As String) As System.Windows.Forms.ToolStripItem

        For Each tsi As ToolStripItem In ts.Items
            If tsi.Name = tsiName Then
                Return tsi
            End If
        Next
        Return Nothing

    End Function
    '
    ' conv -1 --> perche' il primo bottone che serve in posizione zero e' global
    '
    Private Function CreateToolbarButton(ByVal ns As String, ByVal bn As Integer, Optional ByVal TooltipText As String = "") As ToolStripButton

        ' Builds a hidden ToolStripButton whose name, text and image index all come from the
        ' number bn.
        Dim mybutton As New ToolStripButton

        Dim buttontag$

        ' Length is the number of digits in bn, with a minimum of two. Str adds a leading space
        ' for positive numbers, which LTrim removes. For bn = 8, "08" gives "BUTTON08"; for bn =
        ' 24, Right("024", 2) gives "BUTTON24"; for bn = 201, Right("0201", 3) gives "BUTTON201".
        Dim Length = CStr(bn).Trim.Length

        If Length < 2 Then Length = 2

        buttontag = "BUTTON" + Microsoft.VisualBasic.Right("0" + LTrim(Str(bn)), Length)

        Dim MenuItem$ = buttontag
        Dim default_request As Boolean

        ' The text returned by GetMenuItem is used only when default_request comes back True.
        ' Otherwise the button name itself, such as "BUTTON08", becomes the tooltip and text.
        Dim menu_text$ = GetMenuItem(MdiController.LanguageDataSet, ns, DisplayState.TitleText, buttontag, "", Nothing, default_request)

        If default_request = True Then
            'no autorizzazioni
            MenuItem = menu_text
        End If

        ' A tooltip passed in by the caller takes the place of the menu text.
        If TooltipText = "" Then
            mybutton.ToolTipText = MenuItem
        Else
            mybutton.ToolTipText = TooltipText
        End If

        mybutton.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        mybutton.Name = buttontag

        ' Numbers outside 15 to 20 use the image list: bn 1 takes image 0 and bn 24 takes image
        ' 23. Numbers 12 and 13 also show text. Numbers 15 to 20, such as button 20, show text
        ' only.
        If bn < 15 Or bn > 20 Then
            mybutton.ImageIndex = bn - 1
            If bn = 12 Or bn = 13 Then '     overrides the name
                mybutton.Text = MenuItem
            End If
        Else
            mybutton.Text = MenuItem
        End If
        ' Hiding the button through SetToolbarItemVisibility also sets up its Tag, with both
        ' Visible and Enabled recorded as False.
        SetToolbarItemVisibility(mybutton, False)

        Return mybutton

    End Function

    ''' <summary>
    ''' Always uses two digits, so bn 32 gives "BUTTON32". Visibility is set directly rather than
    ''' through SetToolbarItemVisibility, so these items get no Tag, and GetToolbarItemVisibility
    ''' reports False for them.
    ''' </summary>
    Private Sub AddMenuButton(ByVal ns As String, ByVal bn As Integer, ByRef i As Integer)
        Dim buttontag$ = "BUTTON" + Microsoft.VisualBasic.Right("0" + Trim(Str(bn)), 2)

        Dim MenuItem$ = buttontag
        Dim default_request As Boolean

        Dim menu_text$ = GetMenuItem(MdiController.LanguageDataSet, ns, DisplayState.TitleText, buttontag, "", Nothing, default_request)

        If default_request = True Then
            'no autorizzazioni
            MenuItem = menu_text
        End If

        ' Only when default_request is True does the localized text become the caption; otherwise
        ' the caption is the button name.
        Me.MenuStrip2d.Items.Add(MenuItem)

        '
        i = Me.MenuStrip2d.Items.Count - 1
        '
        Me.MenuStrip2d.Items(i).DisplayStyle = ToolStripItemDisplayStyle.Text
        ' The item is found again by index (Count - 1) so it can be renamed and hidden right after
        ' Add.
        Me.MenuStrip2d.Items(i).Name = buttontag
        Me.MenuStrip2d.Items(i).Visible = False

    End Sub

    ''' <summary>
    ''' Clicks on a header (row or column index -1) are ignored, so only real cells reach
    ''' HandleCellSelected.
    ''' </summary>
    Private Sub OnGridCellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_New.CellClick
        If (e.RowIndex >= 0 And e.ColumnIndex >= 0) Then
            Dim MyCell As DataGridViewCell = Grid_New.Rows(e.RowIndex).Cells(e.ColumnIndex)
            HandleCellSelected(MyCell)
        End If
    End Sub


    ''' <summary>
    ''' Handles CellEnter. It exits, in this order, when event handling is off, before
    ''' initialisation, or while _suppressCellEnter is set.
    ''' </summary>
    Private Sub OnGridSelectionChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Grid_New.CellEnter
        If Not Me.EventsHandling Then Exit Sub

        If Me._isInitialized = False Then Exit Sub
        If Me._suppressCellEnter = True Then Exit Sub

        Dim globcol As Integer, globrow As Integer
        GetCurrentCellPosition(globcol, globrow)

        ' Position (0,0) is treated as the origin and nothing is updated, which is the same test
        ' IsAtOrigin applies.
        If globcol = 0 And globrow = 0 Then Exit Sub

        ' The extern indexes are grid positions minus the limits. For example, with globrow 5 and
        ' RowLimit 2, extern_current_x_index becomes 3.
        Me.extern_current_x_index = globrow - Me.RowLimit()
        Me.extern_current_z_index = globcol - Me.ColumnLimit()

        Me.Chart3d.Refresh()
        Me.Configura_strip(True)

        ' While Shift is held, the selection is being extended, so the previously stored
        ' _currentCell is kept.
        If Not (My.Computer.Keyboard.ShiftKeyDown) Then
            If Not (Grid_New.CurrentCell Is Nothing) Then
                Me._currentCell = Grid_New.CurrentCell
            End If
        End If

    End Sub

    ''' <summary>
    ''' The many locals are first passed to Grid_Key_Filter_Edit_Data_ready, with -1 for both
    ''' positions, and then handed in the same order to CalibrationEditor.Grid_key_filter.
    ''' </summary>
    Private Sub OnGridEditCommit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_New.CellDoubleClick

        Dim deviceric%

        deviceric = Me.ArrayIndex


        'posizione cella
        Dim colonna_analog_out_word_matrice%
        Dim riga_analog_out_word_matrice%


        Dim HorizontalValueScale As New ScaleConverter
        Dim LimInfValue#, LimSupValue#
        Dim StrazioneCanZero_string_value$ = ""
        Dim value_label_string$ = ""
        Dim um_value_string$ = ""

        'dati BP
        Dim GridBPsIndexesList As New List(Of GridBPsIndexes)
        Dim RangeIniziale1ComponenteBP As Double
        Dim RangeFinale1ComponenteBP As Double
        Dim TitoloComponentiBP$ = ""
        Dim um1BP$ = ""
        Dim StringaValoriVerticali$ = ""
        Dim GridComponentiBP() As Double = {}

        'dati input da keypress
        Dim StringaComponenteOrizzontale$ = ""
        Dim um2BP$ = ""
        Dim StringaValoriOrizzontali$ = ""
        Dim GridComponentiBP2() As Double = {}


        ' PrimaDiModificaSu_Grid_New always runs, but DopoModificaSu_Grid_New runs only when the
        ' key filter reports success.
        Call PrimaDiModificaSu_Grid_New()

        If Grid_Key_Filter_Edit_Data_ready(deviceric, -1, -1, colonna_analog_out_word_matrice, riga_analog_out_word_matrice, HorizontalValueScale, LimInfValue, LimSupValue, StrazioneCanZero_string_value, value_label_string, um_value_string,
                                                    GridBPsIndexesList, RangeIniziale1ComponenteBP, RangeFinale1ComponenteBP, TitoloComponentiBP, um1BP, StringaValoriVerticali, GridComponentiBP,
                                                    StringaComponenteOrizzontale, um2BP, StringaValoriOrizzontali, GridComponentiBP2) Then

            ' selchange_proibito stays True for the whole editing span and is set back to False
            ' after the editor returns, whatever its result.
            DisplayState.FormStates(deviceric).selchange_proibito = True
            ' ArrayData starts with no elements and is passed to CreaTabella0Based together with
            ' the table's byte count.
            Dim ArrayData(-1) As Byte
            CreaTabella0Based(ArrayData, DisplayState.FormStates(Me.ArrayIndex).Base.num_bytes_tabella)
            Dim ModifiedBytesInfoArray() As ModifiedByteInfo = {}
            ' The current DataModified flag goes into the editor, comes back through
            ' RecuperaDatiModificati, and is then stored as the new DataModified.
            Dim CalibraArrayData As Boolean = Me.DataModified
            ' The shared editor receives the array, offsets, row and column limits, breakpoint
            ' counts and read-only flag here, before Grid_key_filter is called.
            MdiController.CalibrationEditor.InizializzaDati(0, DisplayState.FormStates(deviceric).Base, ModifiedBytesInfoArray,
                                                  MdiController.ServerNodes(0).ECTCommObj,
                                                  MdiController.DeviceXmlStore,
                                                  Me, Me.Descriptor,
                                                  MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText,
                                                  DisplayState.LanguageIndex,
                                                  Me.ArrayContent,
                                                  ArrayData,
                                                  CalibraArrayData,
                                                  MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayState.FormStates(deviceric).Base.Devicename).LSBMSB,
                                                  Me.FirstOffset,
                                                  Me.EndIndex,
                                                  Me.ColumnLimit(),
                                                  Me.RowLimit(),
                                                  Me.Descriptor.Bp2Count,
                                                  Me.Descriptor.Bp1Count,
                                                  Me.IsReadOnly,
                                                  DisplayState.SelectedCount,
                                                  DisplayState.FormStates(Me.ArrayIndex).CalibrazionePassaggio)

            ' Passes _allowEditing and the three input boxes, so the filter can read the direct,
            ' absolute and percentage values.
            If MdiController.CalibrationEditor.Grid_key_filter(MdiController.ActiveChildForm, Me._allowEditing, 7, colonna_analog_out_word_matrice, riga_analog_out_word_matrice, HorizontalValueScale, LimInfValue, LimSupValue, StrazioneCanZero_string_value, value_label_string, um_value_string,
                              GridBPsIndexesList, RangeIniziale1ComponenteBP, RangeFinale1ComponenteBP, TitoloComponentiBP, um1BP, StringaValoriVerticali, GridComponentiBP,
                              StringaComponenteOrizzontale, um2BP, StringaValoriOrizzontali, GridComponentiBP2,
                              Me.correzione_assoluta_valore, Me.correzione_percentuale_valore, Me.Valore_input_diretto) Then

                ' On success, the modified bytes are copied into ArrayData, and the value table is
                ' rebuilt from them.
                MdiController.CalibrationEditor.RecuperaDatiModificati(Me.ArrayContent, ArrayData, CalibraArrayData, ModifiedBytesInfoArray)
                Me.RiCreaTabellaValori(ArrayData)
                'nuovo flag valori calibrati
                Me.DataModified = CalibraArrayData

                DopoModificaSu_Grid_New()

            End If

            DisplayState.FormStates(deviceric).selchange_proibito = False

        End If

    End Sub

    ''' <summary>
    ''' Selecting the grid gives it focus before the MouseDown is passed on as
    ''' CalibrationArray_MouseDown_SWFMEA.
    ''' </summary>
    Private Sub OnGridMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grid_New.MouseDown
        If Not Me.EventsHandling Then Exit Sub
        Grid_New.Select()
        RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
    End Sub

    Private Sub OnGridScroll(sender As Object, e As ScrollEventArgs) Handles Grid_New.Scroll
        'qui bisogna forzare la lettura della griglia perchè essendo virtuale senza lettura non può recuperare i dati
        DisplayState.FormStates(Me.ArrayIndex).MandatoryGridRefresh = True

    End Sub

    ''' <summary>
    ''' Copies the selection without headers, then rewrites the clipboard as plain text in which
    ''' every "." becomes the locale decimal separator. Clipboard.SetText replaces the earlier data
    ''' object, so only the text format is left. Errors are printed and swallowed.
    ''' </summary>
    Private Sub CopyGridToClipboard()

        Try
            Grid_New.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            Dim dataObj As DataObject = Grid_New.GetClipboardContent()
            Clipboard.SetDataObject(dataObj)

            'cambio "." con la virgola in
            Dim MyBuffer = Clipboard.GetText(TextDataFormat.Text)
            LandaVik.StringModule.SostituisciStringa(MyBuffer, ".", LandaVik.StringModule.SeparatoreDecimali())
            Clipboard.SetText(MyBuffer, TextDataFormat.Text)

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        Exit Sub

    End Sub
    ''' <summary>
    ''' Pastes only into Grid_New, and only when at least one cell is selected.
    ''' </summary>
    Public Sub Grid_Incolla_Codice(ByVal LocalGrid As DevComponents.DotNetBar.Controls.DataGridViewX)

        If (LocalGrid.SelectedCells.Count = 0) Then Exit Sub
        If LocalGrid.Name <> "Grid_New" Then Exit Sub

        Dim minRow As Integer
        Dim minColumn As Integer
        Dim maxRow As Integer
        Dim maxColumn As Integer

        ' range by selected cells
        minRow = ColumnLimit() - 1
        If minRow < 0 Then minRow = 0
        minColumn = RowLimit() - 1
        If minColumn < 0 Then minColumn = 0
        maxRow = LocalGrid.Rows.Count - 1
        maxColumn = LocalGrid.Columns.Count - 1

        Dim Cell As DataGridViewCell
        ' Finds the smallest selected row and column at or above the minimums, which becomes the
        ' top-left paste point. For example, with rows 4 to 6 selected and minRow 1, pasting
        ' starts at row 4.
        For Each Cell In LocalGrid.SelectedCells
            If Cell.RowIndex < maxRow And Cell.RowIndex >= minRow Then
                maxRow = Cell.RowIndex
            End If

            If Cell.ColumnIndex < maxColumn And Cell.ColumnIndex >= minColumn Then
                maxColumn = Cell.ColumnIndex
            End If

        Next


        Dim s As String = ""

        Try
            Dim dataObj As IDataObject = Clipboard.GetDataObject()

            If dataObj.GetDataPresent(DataFormats.Text) Then
                s = CType(dataObj.GetData(DataFormats.Text), String)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        ' Both commas and the locale separator are turned into ".", so "1,5" becomes "1.5" before
        ' conversion.
        LandaVik.StringModule.SostituisciStringa(s, ",", ".")
        LandaVik.StringModule.SostituisciStringa(s, LandaVik.StringModule.SeparatoreDecimali(), ".")


        ' The text is split into lines on carriage return, and each line is split into cells on
        ' tab.
        Dim sa() As String = s.Split(ControlChars.Cr)
        Dim b1$, elemento%

        For Each b1 In sa
            ' Pasting stops once the target row passes the end of the grid.
            If maxRow < LocalGrid.RowCount Then
                If b1.Length > 0 Then
                    Dim elem() As String = b1.Split(ControlChars.Tab)
                    For elemento = 0 To elem.GetLength(0) - 1
                        ' Fields that PULISCI_STRINGA cleans to an empty string are skipped, and
                        ' the cell they would fill keeps its value.
                        If PULISCI_STRINGA(elem(elemento), False) <> "" Then
                            Try
                                ' A line stops at its first field whose target cell is not
                                ' selected, which keeps the paste inside the selection. Each value
                                ' is converted to the cell's ValueType, and a conversion error is
                                ' printed while the paste goes on with the next cell.
                                If LocalGrid.SelectedCells.Contains(LocalGrid(maxColumn + elemento, maxRow)) Then
                                    LocalGrid(maxColumn + elemento, maxRow).Value = _
                                                 Convert.ChangeType(PULISCI_STRINGA(elem(elemento), False), _
                                                 LocalGrid(maxColumn + elemento, maxRow).ValueType)
                                Else
                                    Exit For
                                End If
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try
                        End If
                    Next
                End If

                ' The row advances for every line inside the grid, including empty ones.
                maxRow = maxRow + 1
            Else
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' verifica che la griglia non sia vuota
    ''' </summary>
    ''' <returns></returns>
    Private Function IsAtOrigin() As Boolean

        ' verifica griglia vuota
        Dim colindex%, rowindex%
        ' Returns True only when the current cell position is (0,0).
        GetCurrentCellPosition(colindex, rowindex)

        Return (colindex = 0 And rowindex = 0)

    End Function

    ''' <summary>
    ''' The body is empty, so attaching this handler has no effect.
    ''' </summary>
    Private Sub HandleNoOpEvent(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' While event handling is on, redraws the breakpoint values first and the breakpoint lines
    ''' second.
    ''' </summary>
    Private Sub OnChartOverlayChanged(sender As Object, e As EventArgs)
        If Not Me.EventsHandling Then Exit Sub

        Me.Chart3D_MostraValoriDeiBP_Controllo()
        Me.Chart3D_MostraLineeDeiBP_Controllo()

    End Sub

End Class
End Namespace
