' Builds this control's toolbars: ToolStripVettore holds the editing buttons and the value text
' boxes, ToolStripOnLine holds the live buttons and hidden value readouts, and MenuStrip2d holds
' text commands plus image-only align and colour items. Each button is named "BUTTON" plus its
' index, and that name is the key used to fetch its localized caption or tooltip through
' GallaNor.EvneZa.GetMenuItem; the name itself is the fallback text. Every item created here
' stores its requested visible and enabled state in a ToggleState kept in its Tag, and the Get
' helpers read that Tag rather than the live properties. ConfiguraBarra must run before any lookup
' by item name, such as "BUTTON201". Clicks on MenuStrip2d reach ApplyMenuButtonState by item
' name.
Imports DevComponents.DotNetBar
Imports System.Linq
Imports GallaNor
Imports App.Data
Imports App.State
Imports App.Highlight
Imports App.Menus
Imports CalibrationGrid2

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl

#Region " Variabili private "
#Region "Declarations2"
#End Region

#Region "Declarations3"
#End Region

#End Region

#Region " LOCAL FUNCTIONS e SUBs "
    ' Configurazione Barra inserita
#Region "Carica_barra"
    ''' <summary>
    ''' Fills all three strips and localizes the side-panel captions, so other code can then find
    ''' items by name. Only ToolStripVettore is cleared at the start; items appended to
    ''' ToolStripOnLine and MenuStrip2d and the AddHandler subscriptions pile up again on each
    ''' further call.
    ''' </summary>
    Public Sub ConfiguraBarra()

        Dim indice_pulsante As Integer, STRU_INDEX As Integer
        STRU_INDEX = myWindowIndex
        ' Clearing first keeps ToolStripVettore from holding two copies of its buttons when the
        ' bar is rebuilt.
        ToolStripVettore.Items.Clear()
        indice_pulsante = 1
        ' Buttons 1 to 7 come first, in index order. Each is created hidden by
        ' Carica_pulsante_semplice.
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))

        indice_pulsante = 2
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 3
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 4
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 5
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 6
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 7
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        ' Indices 8 and 9 are skipped here and appended later, after the modifications separator,
        ' which changes their place on the strip.
        indice_pulsante = 10
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 11
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 12
        ' For buttons 12 to 14 the tooltip comes from a separate "_TOOLTIP" key, which overrides
        ' the looked-up name text. Buttons 12 and 13 still use that name text as their visible
        ' caption.
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante, MenuTextHelper.GetMenuItemText("frmWinEditor", "BUTTON12_TOOLTIP", Nothing)))
        indice_pulsante = 13
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante, MenuTextHelper.GetMenuItemText("frmWinEditor", "BUTTON13_TOOLTIP", Nothing)))
        indice_pulsante = 14
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante, MenuTextHelper.GetMenuItemText("frmWinEditor", "BUTTON14_TOOLTIP", Nothing)))

        'toolbar on line 
        indice_pulsante = 23
        ' Index 20 falls in the 15–20 range, so Carica_pulsante_semplice gives it a caption and no
        ' image index.
        ToolStripOnLine.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))

        indice_pulsante = 20
        ToolStripOnLine.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))

        ' An index of 201 gives the three-digit name "BUTTON201", which the next lines look up.
        ' The resource image is assigned after creation in place of the image-list entry.
        indice_pulsante = 201
        ToolStripOnLine.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        ToolStripOnLine.Items("BUTTON201").Image = My.Resources.follow16

        ' The highlight on BUTTON201 mirrors CalibrationGridModule.EditPointEnabled at the time
        ' the bar is built; toggling it later is done elsewhere.
        If CalibrationGridModule.EditPointEnabled = False Then
            HighlightHelper.ClearHighlight(ToolStripOnLine.Items("BUTTON201"))
        Else
            HighlightHelper.SetHighlight(ToolStripOnLine.Items("BUTTON201"))
        End If


        Dim singlesep As ToolStripSeparator
        Dim singlelabel As ToolStripLabel
        Dim SharSep As ToolStripSeparator

        ' Each readout group is a separator, a caption label and a value label, all created hidden
        ' and looked up later by these fixed names. Visible is set directly here, so their Tag
        ' stays Nothing.
        singlesep = New ToolStripSeparator
        singlesep.Name = "HorizontalValueSeparator"
        singlesep.Visible = False
        ToolStripOnLine.Items.Add(singlesep)

        singlelabel = New ToolStripLabel("")
        singlelabel.Name = "HorizontalValueLabel"
        singlelabel.DisplayStyle = ToolStripItemDisplayStyle.Text
        singlelabel.AutoSize = True
        singlelabel.TextAlign = ContentAlignment.MiddleCenter
        singlelabel.Visible = False
        ToolStripOnLine.Items.Add(singlelabel)

        ' AutoSize is off so the fixed 70-pixel width holds whatever text is shown. The bold font
        ' is built from the control's own font family and size.
        singlelabel = New ToolStripLabel("")
        singlelabel.Name = "HorizontalValue"
        singlelabel.BackColor = System.Drawing.Color.White
        singlelabel.Font = New Drawing.Font(Me.Font.FontFamily, Me.Font.Size, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point, CType(0, Byte))
        singlelabel.AutoSize = False
        singlelabel.Width = 70
        singlelabel.TextAlign = ContentAlignment.MiddleCenter
        singlelabel.Visible = False

        ToolStripOnLine.Items.Add(singlelabel)

        singlesep = New ToolStripSeparator
        singlesep.Name = "VerticalValueSeparator"
        singlesep.Visible = False
        ToolStripOnLine.Items.Add(singlesep)

        singlelabel = New ToolStripLabel("")
        singlelabel.Name = "VerticalValueLabel"
        singlelabel.DisplayStyle = ToolStripItemDisplayStyle.Text
        singlelabel.AutoSize = True
        singlelabel.TextAlign = ContentAlignment.MiddleCenter
        singlelabel.Visible = False
        ToolStripOnLine.Items.Add(singlelabel)

        singlelabel = New ToolStripLabel("")
        singlelabel.Name = "VerticalValue"
        singlelabel.BackColor = System.Drawing.Color.White
        singlelabel.Font = New Drawing.Font(Me.Font.FontFamily, Me.Font.Size, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point, CType(0, Byte))
        singlelabel.AutoSize = False
        singlelabel.Width = 70
        singlelabel.TextAlign = ContentAlignment.MiddleCenter
        singlelabel.Visible = False

        ToolStripOnLine.Items.Add(singlelabel)

        ' This group repeats the horizontal and vertical layout, but its value label uses the
        ' system window colour instead of plain white.
        singlesep = New ToolStripSeparator
        singlesep.Name = "RelatedChannelSeparator"
        singlesep.Visible = False
        ToolStripOnLine.Items.Add(singlesep)

        singlelabel = New ToolStripLabel("")
        singlelabel.Name = "RelatedChannelLabel"
        singlelabel.DisplayStyle = ToolStripItemDisplayStyle.Text
        singlelabel.AutoSize = True
        singlelabel.TextAlign = ContentAlignment.MiddleCenter
        singlelabel.Visible = False
        ToolStripOnLine.Items.Add(singlelabel)

        singlelabel = New ToolStripLabel("")
        singlelabel.Name = "RelatedChannelValue"
        singlelabel.BackColor = System.Drawing.SystemColors.Window
        singlelabel.Font = New Drawing.Font(Me.Font.FontFamily, Me.Font.Size, Drawing.FontStyle.Bold, Drawing.GraphicsUnit.Point, CType(0, Byte))
        singlelabel.AutoSize = False
        singlelabel.Width = 70
        singlelabel.TextAlign = ContentAlignment.MiddleCenter
        singlelabel.Visible = False

        ToolStripOnLine.Items.Add(singlelabel)

        indice_pulsante = 21
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))

        indice_pulsante = 26
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        indice_pulsante = 40
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))
        ' The separator gets its name by index because Items.Add(ToolStripItem) appends at the
        ' end, so Count - 1 is the item just added. Hiding it through SetToolbarItemVisibility
        ' records the hidden state in its Tag.
        SharSep = New ToolStripSeparator()
        ToolStripVettore.Items.Add(SharSep)
        Dim itemIndex = ToolStripVettore.Items.Count - 1
        ToolStripVettore.Items(itemIndex).Name = "SEPARATOREMODIFICHE"
        SetToolbarItemVisibility(ToolStripVettore.Items(itemIndex), False)

        ' Buttons 8, 9 and 24 sit after the modifications separator and are hidden like every
        ' other button.
        indice_pulsante = 8
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))

        indice_pulsante = 9
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))

        indice_pulsante = 24
        ToolStripVettore.Items.Add(Carica_pulsante_semplice("frmWinEditor", indice_pulsante))

        Dim indice As Integer


        ' Indices 15 to 19 become text-only MenuStrip2d items, each named "BUTTON15" to "BUTTON19"
        ' and hidden.
        indice_pulsante = 15
        Carica_pulsante_menu2d("frmWinEditor", indice_pulsante)
        indice_pulsante = 16
        Carica_pulsante_menu2d("frmWinEditor", indice_pulsante)
        indice_pulsante = 17
        Carica_pulsante_menu2d("frmWinEditor", indice_pulsante)
        indice_pulsante = 18
        Carica_pulsante_menu2d("frmWinEditor", indice_pulsante)
        indice_pulsante = 19
        Carica_pulsante_menu2d("frmWinEditor", indice_pulsante)
        ' The colour and align items are added as image-only entries and named by hand, since they
        ' do not go through the lookup helpers. "BUTTON32" gets no visibility call, so it stays
        ' visible with no Tag.
        MenuStrip2d.Items.Add(My.Resources.colori)
        indice = MenuStrip2d.Items.Count - 1
        MenuStrip2d.Items(indice).DisplayStyle = ToolStripItemDisplayStyle.Image
        MenuStrip2d.Items(indice).Name = "BUTTON32"
        MenuStrip2d.Items.Add(My.Resources.allinea_dx)
        indice = MenuStrip2d.Items.Count - 1
        MenuStrip2d.Items(indice).DisplayStyle = ToolStripItemDisplayStyle.Image
        MenuStrip2d.Items(indice).Name = "BALV"

        ' The align items use DotNetBar super tooltips instead of ToolTipText. They are marked
        ' visible through SetToolbarItemVisibility so their Tag reports them as shown.
        Dim myToolTip As SuperTooltipInfo = New SuperTooltipInfo
        myToolTip.Color = eTooltipColor.Office2003
        myToolTip.BodyText = MenuTextHelper.GetMenuItemText("ToolTip", "ALIGN_VERTICALLY_2D_CHART", Nothing)
        GetSuperTooltip().SetSuperTooltip(MenuStrip2d.Items(indice), myToolTip)
        SetToolbarItemVisibility(MenuStrip2d.Items(indice), True)

        MenuStrip2d.Items.Add(My.Resources.allinea_basso)
        indice = MenuStrip2d.Items.Count - 1
        MenuStrip2d.Items(indice).DisplayStyle = ToolStripItemDisplayStyle.Image
        MenuStrip2d.Items(indice).Name = "BALH"

        Dim myToolTip1 As SuperTooltipInfo = New SuperTooltipInfo
        myToolTip1.Color = eTooltipColor.Office2003
        myToolTip1.BodyText = MenuTextHelper.GetMenuItemText("ToolTip", "ALIGN_HORIZONTALLY_2D_CHART", Nothing)
        GetSuperTooltip().SetSuperTooltip(MenuStrip2d.Items(indice), myToolTip1)
        SetToolbarItemVisibility(MenuStrip2d.Items(indice), True)

        ' The three input boxes share the same 50-pixel fixed width and the configured text-box
        ' font size. Each one gets its own KeyDown handler.
        Valore_input_diretto.AutoSize = False
        Valore_input_diretto.Width = 50
        Valore_input_diretto.BorderStyle = BorderStyle.FixedSingle
        Valore_input_diretto.Font = New Font(Valore_input_diretto.Font.FontFamily, FontModule.GetCustomFontSize(ApplicationState.TextboxFontSizeType))
        Valore_input_diretto.ToolTipText = MenuTextHelper.GetMenuItemText("frmWinEditor", "BUTTON27", Nothing)
        ' Each box is appended after its separator, and the two correction boxes are followed by
        ' their label. These items are fields created outside this method.
        AddHandler Valore_input_diretto.KeyDown, AddressOf HandleGridKeyDown
        ToolStripVettore.Items.Add(Valore_input_diretto_separatore)
        ToolStripVettore.Items.Add(Valore_input_diretto)

        correzione_assoluta_valore.AutoSize = False
        correzione_assoluta_valore.Width = 50
        correzione_assoluta_valore.BorderStyle = BorderStyle.FixedSingle
        correzione_assoluta_valore.Font = New Font(correzione_assoluta_valore.Font.FontFamily, FontModule.GetCustomFontSize(ApplicationState.TextboxFontSizeType))
        correzione_assoluta_valore.ToolTipText = MenuTextHelper.GetMenuItemText("frmWinEditor", "BUTTON28", Nothing)
        AddHandler correzione_assoluta_valore.KeyDown, AddressOf OnGridKeyDown
        ToolStripVettore.Items.Add(correzione_assoluta_valore_separatore)
        ToolStripVettore.Items.Add(correzione_assoluta_valore)
        ToolStripVettore.Items.Add(correzione_assoluta_valore_etichetta)

        correzione_percentuale_valore.AutoSize = False
        correzione_percentuale_valore.Width = 50
        correzione_percentuale_valore.BorderStyle = BorderStyle.FixedSingle
        correzione_percentuale_valore.Font = New Font(correzione_percentuale_valore.Font.FontFamily, FontModule.GetCustomFontSize(ApplicationState.TextboxFontSizeType))
        correzione_percentuale_valore.ToolTipText = MenuTextHelper.GetMenuItemText("frmWinEditor", "BUTTON29", Nothing)
        AddHandler correzione_percentuale_valore.KeyDown, AddressOf HandleValueKeyDown
        ToolStripVettore.Items.Add(correzione_percentuale_valore_separatore)
        ToolStripVettore.Items.Add(correzione_percentuale_valore)
        ToolStripVettore.Items.Add(correzione_percentuale_valore_etichetta)

        ' The BP3D group starts hidden and read-only. The value shown in it is set by other code.
        BP3D_Separator.Visible = False
        BP3D_Label.Visible = False
        BP3D_TEXT.Visible = False
        BP3D_TEXT.ReadOnly = True
        ToolStripVettore.Items.Add(BP3D_Separator)
        ToolStripVettore.Items.Add(BP3D_Label)
        BP3D_TEXT.AutoSize = False
        BP3D_TEXT.Width = 50
        BP3D_TEXT.BorderStyle = BorderStyle.FixedSingle
        BP3D_TEXT.Font = New Font(BP3D_TEXT.Font.FontFamily, FontModule.GetCustomFontSize(ApplicationState.TextboxFontSizeType))
        BP3D_TEXT.ToolTipText = MenuTextHelper.GetMenuItemText("frmWinEditor", "BUTTON30", Nothing)
        ' A double-click on the read-only box runs OnWindowShown, and entering it runs OnNoOp.
        AddHandler BP3D_TEXT.DoubleClick, AddressOf OnWindowShown
        AddHandler BP3D_TEXT.Enter, AddressOf OnNoOp
        ToolStripVettore.Items.Add(BP3D_TEXT)

        ' ButtonALV and ButtonALH are not on any strip built here; they only receive their
        ' 3D-chart super tooltips.
        Dim myToolTip2 As SuperTooltipInfo = New SuperTooltipInfo
        myToolTip2.Color = eTooltipColor.Office2003
        myToolTip2.BodyText = MenuTextHelper.GetMenuItemText("ToolTip", "ALIGN_VERTICALLY_3D_CHART", Nothing)
        GetSuperTooltip().SetSuperTooltip(ButtonALV, myToolTip2)

        Dim myToolTip3 As SuperTooltipInfo = New SuperTooltipInfo
        myToolTip3.Color = eTooltipColor.Office2003
        myToolTip3.BodyText = MenuTextHelper.GetMenuItemText("ToolTip", "ALIGN_HORIZONTALLY_3D_CHART", Nothing)
        GetSuperTooltip().SetSuperTooltip(ButtonALH, myToolTip3)

        'barra laterale
        AbsCheckBox.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITOPTIONS_ALGCHECKBOX", Nothing)
        ' The side-panel check boxes, layout captions and tab titles are localized from the same
        ' "frmWinEditor" table as the buttons.
        PercCheckBox.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITOPTIONS_PERCENTCHECKBOX", Nothing)
        AbsIncLayoutControlItem.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITOPTIONS_ALGSMALL", Nothing)
        AbsShiftIncLayoutControlItem.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITOPTIONS_ALGLARGE", Nothing)
        PercIncLayoutControlItem.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITOPTIONS_PERCENTSMALL", Nothing)
        PercShiftIncLayoutControlItem.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITOPTIONS_PERCENTLARGE", Nothing)

        NotesTabItem.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_NOTES", Nothing)
        RelationTabItem.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_GROUPS", Nothing)
        HistoryTabItem.Text = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_HISTORY", Nothing)
    End Sub
#End Region


    ''' <summary>
    ''' Scans only the top-level Items of the strip and returns the first item whose Name matches
    ''' exactly, or Nothing if none does. Items inside drop-downs are not searched.
    ''' </summary>
    Public Function GetTooStripItemFromName(ByVal ts As ToolStrip, ByVal tsiName As String) As ToolStripItem
        For Each tsi As ToolStripItem In ts.Items
            If (tsi.Name = tsiName) Then Return tsi
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Creates a hidden toolbar button named from its index. The caption and tooltip come from the
    ''' settings table for the current language, and an explicit non-empty tooltiptext argument
    ''' overrides the tooltip.
    ''' </summary>
    Public Function Carica_pulsante_semplice(nometabella As String, indicedatabase As Integer, Optional tooltiptext As String = "") As ToolStripButton
        Dim DA_PULS As New ToolStripButton
        Dim lunpul As Integer

        ' The width is the number of digits in the index, with a minimum of two. For example, 5
        ' gives "05" and "BUTTON05", 12 gives "BUTTON12", and 201 gives "0201", cut to three
        ' characters, so "BUTTON201".
        lunpul = CStr(indicedatabase).Trim.Length
        If lunpul < 2 Then lunpul = 2
        Dim NomeVariabile As String = "BUTTON" & Microsoft.VisualBasic.Right("0" & LTrim(Str$(indicedatabase)), lunpul)
        Dim testo_tooltip As String = NomeVariabile
        Dim GetMyItemFound As Boolean
        ' GetMyItemFound is set by the lookup. When it is False, the button keeps its own name as
        ' tooltip and caption.
        Dim stringafinestra As String = GallaNor.EvneZa.GetMenuItem(StartupModule.SettingsDataSet, nometabella, ApplicationState.LanguageCode, NomeVariabile, "", Nothing, GetMyItemFound)
        If GetMyItemFound Then
            testo_tooltip = stringafinestra
        End If
        If tooltiptext = "" Then
            DA_PULS.ToolTipText = testo_tooltip
        Else
            DA_PULS.ToolTipText = tooltiptext
        End If

        DA_PULS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        DA_PULS.Name = NomeVariabile
        ' Indices outside 15–20 use image-list entry index − 1, so button 1 uses image 0. Indices
        ' 15 to 20 show only the text caption.
        If indicedatabase < 15 Or indicedatabase > 20 Then
            DA_PULS.ImageIndex = indicedatabase - 1
            If indicedatabase = 12 Or indicedatabase = 13 Then DA_PULS.Text = testo_tooltip
            ' Button 40 is remapped to image 26 instead of 39.
            If indicedatabase = 40 Then DA_PULS.ImageIndex = 26
            DA_PULS.ImageScaling = ToolStripItemImageScaling.None
        Else
            DA_PULS.Text = testo_tooltip
        End If
        ' Every button starts hidden, and the hidden state is stored in its Tag, so callers must
        ' show the buttons they need.
        SetToolbarItemVisibility(DA_PULS, False)
        Return DA_PULS
    End Function

    ''' <summary>
    ''' Mirrors Carica_pulsante_semplice for a drop-down button, but the name is always cut to two
    ''' digits. It has no image remap for 40 and no ImageScaling setting.
    ''' </summary>
    Public Function Carica_pulsante_dropdown(nometabella As String, indicedatabase As Integer, Optional tooltiptext As String = "") As ToolStripDropDownButton
        Dim NomeVariabile As String = "BUTTON" & Microsoft.VisualBasic.Right("0" & Trim$(Str$(indicedatabase)), 2)
        Dim testo_tooltip As String = NomeVariabile
        Dim GetMyItemFound As Boolean
        Dim stringafinestra As String = GallaNor.EvneZa.GetMenuItem(StartupModule.SettingsDataSet, nometabella, ApplicationState.LanguageCode, NomeVariabile, "", Nothing, GetMyItemFound)
        If GetMyItemFound Then
            testo_tooltip = stringafinestra
        End If
        Dim DA_PULS As New ToolStripDropDownButton("", Nothing, Nothing, "")
        If tooltiptext = "" Then
            DA_PULS.ToolTipText = testo_tooltip
        Else
            DA_PULS.ToolTipText = tooltiptext
        End If

        DA_PULS.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.ImageAndText
        DA_PULS.Name = NomeVariabile
        If indicedatabase < 15 Or indicedatabase > 20 Then
            DA_PULS.ImageIndex = indicedatabase - 1
            If indicedatabase = 12 Or indicedatabase = 13 Then DA_PULS.Text = testo_tooltip
        Else
            DA_PULS.Text = testo_tooltip
        End If
        SetToolbarItemVisibility(DA_PULS, False)
        Return DA_PULS
    End Function


    ''' <summary>
    ''' Keeps the requested visibility in the Tag's ToggleState as well as on the item. The Visible
    ''' getter of a ToolStripItem reports whether it is actually displayed, so it reads False while
    ''' its strip is hidden.
    ''' </summary>
    Public Sub SetToolbarItemVisibility(ByVal ToolstripItemVariable As ToolStripItem, ByVal Visible As Boolean)
        Dim myTag As ToggleState
        ' The Tag must be Nothing or a ToggleState. Any other object makes DirectCast throw
        ' InvalidCastException.
        If ToolstripItemVariable.Tag Is Nothing Then
            myTag = New ToggleState
        Else
            myTag = DirectCast(ToolstripItemVariable.Tag, ToggleState)
        End If
        myTag.IsFirstEnabled = Visible
        ToolstripItemVariable.Tag = myTag
        ' Only IsFirstEnabled is changed, so an enabled state already stored by
        ' SetToolbarItemEnable in the same Tag is kept.
        ToolstripItemVariable.Visible = Visible
    End Sub

    ''' <summary>
    ''' Reads the visibility stored by SetToolbarItemVisibility, not the live Visible property. When
    ''' the Tag is Nothing, it returns whatever a fresh ToggleState reports.
    ''' </summary>
    Public Function GetToolbarItemVisibility(ByVal ToolstripItemVariable As ToolStripItem) As Boolean
        Dim myTag As ToggleState
        If ToolstripItemVariable.Tag Is Nothing Then
            myTag = New ToggleState
        Else
            myTag = DirectCast(ToolstripItemVariable.Tag, ToggleState)
        End If
        Return myTag.IsFirstEnabled
    End Function

    ''' <summary>
    ''' Counterpart of SetToolbarItemVisibility for the enabled state, stored in IsSecondEnabled of
    ''' the same ToggleState.
    ''' </summary>
    Public Sub SetToolbarItemEnable(ByVal ToolstripItemVariable As ToolStripItem, ByVal Enabled As Boolean)
        Dim myTag As ToggleState
        If ToolstripItemVariable.Tag Is Nothing Then
            myTag = New ToggleState
        Else
            myTag = DirectCast(ToolstripItemVariable.Tag, ToggleState)
        End If
        myTag.IsSecondEnabled = Enabled
        ToolstripItemVariable.Tag = myTag
        ToolstripItemVariable.Enabled = Enabled
    End Sub

    ''' <summary>
    ''' Returns the stored enabled state. When the Tag is Nothing, it returns a fresh ToggleState's
    ''' value without writing it back to the item.
    ''' </summary>
    Public Function GetToolbarItemEnable(ByVal ToolstripItemVariable As ToolStripItem) As Boolean
        Dim myTag As ToggleState
        If ToolstripItemVariable.Tag Is Nothing Then
            myTag = New ToggleState
        Else
            myTag = DirectCast(ToolstripItemVariable.Tag, ToggleState)
        End If
        Return myTag.IsSecondEnabled
    End Function

    ''' <summary>
    ''' Appends a hidden, text-only MenuStrip2d item whose text is the localized caption and whose
    ''' Name is the two-digit "BUTTONnn" key used by Toolbar2dDropDown.
    ''' </summary>
    Public Sub Carica_pulsante_menu2d(ByVal nometabella As String, ByVal indicedatabase As Integer)
        Dim posizione As Integer
        Dim NomeVariabile As String = "BUTTON" & Microsoft.VisualBasic.Right("0" & Trim$(Str$(indicedatabase)), 2)
        Dim testo_tooltip As String = NomeVariabile
        Dim GetMyItemFound As Boolean
        Dim stringafinestra As String = GallaNor.EvneZa.GetMenuItem(StartupModule.SettingsDataSet, nometabella, ApplicationState.LanguageCode, NomeVariabile, "", Nothing, GetMyItemFound)
        If GetMyItemFound Then
            testo_tooltip = stringafinestra
        End If

        ' The item is located by Count - 1 right after Add, so this relies on Add appending at the
        ' end.
        MenuStrip2d.Items.Add(testo_tooltip)
        posizione = MenuStrip2d.Items.Count - 1
        MenuStrip2d.Items(posizione).DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        MenuStrip2d.Items(posizione).Name = NomeVariabile
        SetToolbarItemVisibility(MenuStrip2d.Items(posizione), False)
    End Sub

    ''' <summary>
    ''' Appends a hidden ToolStripTextBox to MenuStrip2d with the localized text as its tooltip. It
    ''' returns the new item's position through the ByRef Indicepulsante.
    ''' </summary>
    Public Sub Carica_caselladitesto_menu2d(ByVal nometabella As String, ByVal indicedatabase As Integer, ByRef Indicepulsante As Integer)
        Dim NomeVariabile As String = "BUTTON" & Microsoft.VisualBasic.Right("0" & Trim$(Str$(indicedatabase)), 2)
        Dim testo_tooltip As String = NomeVariabile
        Dim GetMyItemFound As Boolean
        Dim stringafinestra As String = GallaNor.EvneZa.GetMenuItem(StartupModule.SettingsDataSet, nometabella, ApplicationState.LanguageCode, NomeVariabile, "", Nothing, GetMyItemFound)
        If GetMyItemFound Then
            testo_tooltip = stringafinestra
        End If

        Dim myToolStripTextBox As New ToolStripTextBox
        MenuStrip2d.Items.Add(myToolStripTextBox)
        ' The position is read immediately after Add, before any other item is appended, so it
        ' matches the new text box.
        Indicepulsante = MenuStrip2d.Items.Count - 1
        MenuStrip2d.Items(Indicepulsante).ToolTipText = testo_tooltip
        MenuStrip2d.Items(Indicepulsante).Name = NomeVariabile
        SetToolbarItemVisibility(MenuStrip2d.Items(Indicepulsante), False)
    End Sub

    ''' <summary>
    ''' Each MenuStrip2d click, including the image items BUTTON32, BALV and BALH, is dispatched by
    ''' the item's Name alone to ApplyMenuButtonState.
    ''' </summary>
    Private Sub Toolbar2dDropDown(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip2d.ItemClicked
        Dim cp As String = e.ClickedItem.Name
        ApplyMenuButtonState(cp)
    End Sub


#End Region


End Class
End Namespace
