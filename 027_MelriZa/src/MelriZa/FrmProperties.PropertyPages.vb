' Builds the grid-based property pages of this form for the window index returned by
' CalibrationWindowLoader.GetActiveWindowIndex. Each Boolean argument decides whether one
' DBDataGridView is created, given a fixed number of rows with localized headers and typed value
' cells, stored in a form field, and placed on a new page of the Prop tab control. Every grid goes
' through the same steps in the same order: columns, SetPropGridCommonProperties, rows, per-row
' cell setup, edit gating from DisplayState, then the tab page and AddPropertyPageHandlers.
' Anything that later reads or fills these grids must use the row indexes fixed here. Most rows
' start hidden, and this method sets only their shape, defaults and editability.
Imports DevComponents.DotNetBar
Imports ECTBaseClassLibraryAC
Imports GallaNor
Imports LandaVik
Imports ECTSCLibrary
Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports DisplayControl

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits Metro.MetroForm

    ''' <summary>
    ''' Each page flag adds one tab, and the tabs are added in a fixed order: MainSettings, Scaling,
    ''' Look, Led, Gauge, Pot, CommandP, CustomSliderSettingsP. synchroFlag only sets the visibility
    ''' of row 2 of the main settings grid, so it has no effect when MainSettingsflag is False. The
    ''' gauge page also needs the active form's LivelloPrivilegio to equal 1. A grid field is
    ''' reassigned only when its flag is True; with a False flag the field keeps whatever it already
    ''' held.
    ''' </summary>
    Sub ConfiguraContenitoriPropertyPage(ByVal MainSettingsflag As Boolean, ByVal scalingflag As Boolean, ByVal lookflag As Boolean, ByVal ledflag As Boolean, ByVal gaugeflag As Boolean, ByVal potflag As Boolean, ByVal commandFlag As Boolean, ByVal synchroFlag As Boolean, ByVal customSliderSettingsFlag As Boolean)
        Dim num As Integer
        Dim m As Byte
        Dim o As Byte
        Dim flag As Boolean
        Dim flag2 As Boolean
        Dim flag3 As Boolean
        Dim TempPage As TabPage
        Dim s As String
        Dim SottoPage As TabPage
        Dim BaseFont As Font
        Dim row As DataGridViewRow
        Dim btn As DataGridViewButtonCell

        ' One bold font, built from the default control font name and the scale-factor size, is
        ' shared by every grid built below. It is applied to the header and default style of each
        ' row whose value the user may set directly. Display-only rows keep the grid's regular
        ' font and instead get a shaded background.
        BaseFont = New Font(Control.DefaultFont.Name, GetCustomFontSize(DisplayState.ScaleFactor), FontStyle.Bold)

        ' Runs before the active index is read and before any page is added, so anything it does
        ' to Prop happens ahead of the new pages.
        EliminaContenitoriProperty()
        ' A result of -1 means no active window. Every later step that reads
        ' DisplayState.FormStates(num) is guarded by num > -1. When num is -1, each grid keeps its
        ' default Enabled state and the read-only values set while building the rows.
        num = CalibrationWindowLoader.GetActiveWindowIndex()
        If MainSettingsflag Then
            ' Each grid gets its own regular-style font at the scaled size, taken from the form's
            ' font family. This is separate from BaseFont, which starts from Control.DefaultFont.
            Me.GeneralGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}
            ' All eight grids route CurrentCellDirtyStateChanged to the same
            ' HandleCurrentCellDirty handler, so a change to that handler affects every page.
            AddHandler GeneralGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            GeneralGrid.Name = "MainSettingsGrid"

            GeneralGrid.Columns.Clear()
            ' Each grid gets exactly two columns. _valueColumnIndex and ButtonColumnIndex select
            ' between them throughout this method, so adding or reordering columns would shift
            ' every cell reference below.
            GeneralGrid.Columns.Add("PropertyM", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            GeneralGrid.Columns.Add("ButtM", "")
            ' The narrow button column holds the "..." cells that some rows replace in it. The
            ' Scaling, Led, Gauge and slider grids hide this column instead.
            GeneralGrid.Columns(ButtonColumnIndex).Width = 30

            SetPropGridCommonProperties(GeneralGrid)

            ' Rows can be added only after the columns exist, because DataGridView refuses rows
            ' when it has no columns. This call creates rows 0 to 10, and every index used below
            ' for this grid must stay within that range.
            GeneralGrid.Rows.Add(11)

            GeneralGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))

            GeneralGrid.Rows(0).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(0).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT70", Nothing))

            ' Row 0's value cannot be typed. Its only interactive cell is the "..." button placed
            ' in the button column just below. Rows 1 and 3 follow the same pattern.
            GeneralGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = True
            GeneralGrid.Rows(0).Visible = False

            ' A fresh DataGridViewButtonCell is built for each row because one cell instance
            ' cannot sit in two grid positions. Reusing the same btn object would throw when it is
            ' assigned the second time. cella0 is only an alias of btn at this point.
            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella0 = btn
            GeneralGrid.Rows(0).Cells(ButtonColumnIndex) = cella0

            GeneralGrid.Rows(1).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(1).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT71", Nothing))

            GeneralGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = True
            GeneralGrid.Rows(1).Visible = False

            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella1 = btn
            GeneralGrid.Rows(1).Cells(ButtonColumnIndex) = cella1

            GeneralGrid.Rows(2).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(2).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT150", Nothing))
            ' This is the only main-settings row whose visibility is decided here. It follows
            ' synchroFlag, while rows 0, 1 and 3 to 10 are created hidden.
            GeneralGrid.Rows(2).Visible = synchroFlag


            ' The default text cell is replaced with a checkbox cell. ReadOnly is set after the
            ' assignment because the flag belongs to the cell instance; setting it before the swap
            ' would be lost with the old cell.
            Dim cella2 = New DataGridViewCheckBoxCell()
            GeneralGrid.Rows(2).Cells(_valueColumnIndex) = cella2
            GeneralGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False


            GeneralGrid.Rows(3).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(3).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = False
            GeneralGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT72", Nothing))
            GeneralGrid.Rows(3).Visible = False

            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella3 = btn
            GeneralGrid.Rows(3).Cells(ButtonColumnIndex) = cella3

            GeneralGrid.Rows(4).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(4).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = False


            GeneralGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT73", Nothing))
            Dim cella4 = New DataGridViewComboBoxCell()
            ' Fills the combo with the strings "1" to "8". Str puts a leading space before
            ' positive numbers, so Trim is needed: for example, Str(3) gives " 3" and Trim turns
            ' it into "3", which must match the stored value exactly.
            For m = 1 To 8
                cella4.Items.Add(Trim(Str(m)))
            Next

            ' The value is set to the first item string, "1". A combo cell whose value is not one
            ' of its items raises the grid's DataError when it is shown, so a default must come
            ' from Items. This row's final ReadOnly state is set later by the num > -1 block.
            cella4.Value = cella4.Items(0).ToString
            GeneralGrid.Rows(4).Cells(_valueColumnIndex) = cella4
            GeneralGrid.Rows(4).Visible = False

            GeneralGrid.Rows(5).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(5).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(5).Cells(_valueColumnIndex).ReadOnly = False


            GeneralGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT74", Nothing))

            GeneralGrid.Rows(5).Visible = False

            GeneralGrid.Rows(6).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(6).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(6).Cells(_valueColumnIndex).ReadOnly = False


            GeneralGrid.Rows(6).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT75", Nothing))


            Dim cella5 = New DataGridViewComboBoxCell()
            ' Lists the powers of two from 2^0 to 2^4. The ^ operator returns a Double, so Str(2 ^
            ' 4) gives " 16", and Trim turns it into "16". The items are therefore "1", "2", "4",
            ' "8" and "16", with "1" as the default.
            For o = 0 To 4
                cella5.Items.Add(Trim(Str(2 ^ o)))
            Next
            cella5.Value = cella5.Items(0).ToString
            GeneralGrid.Rows(6).Cells(_valueColumnIndex) = cella5

            GeneralGrid.Rows(6).Visible = False

            GeneralGrid.Rows(7).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT76", Nothing))
            GeneralGrid.Rows(7).Cells(_valueColumnIndex).ReadOnly = True
            ' Display-only rows take the row-header background and keep the regular font, so they
            ' read as labels rather than inputs. Row 9 below uses the same treatment.
            GeneralGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = GeneralGrid.RowHeadersDefaultCellStyle.BackColor


            GeneralGrid.Rows(7).Visible = False

            GeneralGrid.Rows(8).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(8).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(8).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT77", Nothing))
            GeneralGrid.Rows(8).Cells(_valueColumnIndex).ReadOnly = False

            GeneralGrid.Rows(8).Visible = False

            GeneralGrid.Rows(9).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT78", Nothing))

            GeneralGrid.Rows(9).Cells(_valueColumnIndex).ReadOnly = True
            GeneralGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = GeneralGrid.RowHeadersDefaultCellStyle.BackColor



            GeneralGrid.Rows(9).Visible = False

            GeneralGrid.Rows(10).HeaderCell.Style.Font = BaseFont
            GeneralGrid.Rows(10).DefaultCellStyle.Font = BaseFont
            GeneralGrid.Rows(10).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT79", Nothing))
            GeneralGrid.Rows(10).Cells(_valueColumnIndex).ReadOnly = False

            GeneralGrid.Rows(10).Visible = False

            ' The rest of this block needs a valid window index, because it reads
            ' DisplayState.FormStates(num) and DisplayState.DisplayForms(num).
            flag = num > -1
            If flag Then
                flag2 = DisplayState.FormStates(num).Modifica_Abilitata
                ' The main grid is enabled only when Modifica_Abilitata is True for the active
                ' form. This condition is looser than the one the other grids use for Enabled; the
                ' stricter test is applied here per cell instead.
                GeneralGrid.Enabled = flag2
                ' In VB, comparison binds tighter than Not, so the middle term means
                ' CondizioneRispettoADatabase <> 2. Example: with Modifica_Abilitata True,
                ' CondizioneRispettoADatabase 2 and LivelloPrivilegio 1, flag3 = True And (False
                ' Or False) = False, so the value cells listed below become read-only. With
                ' LivelloPrivilegio 2, the result is True and they stay editable. And does not
                ' short-circuit, so both DisplayState lookups run even when Modifica_Abilitata is
                ' False.
                flag3 = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
                ' These are the rows whose values the user may set. Rows 0, 1, 7 and 9 are left
                ' out, so they keep the ReadOnly True given while they were built. This loop also
                ' fixes the final state of rows 4 and 6, whose combo cells replaced the cells that
                ' first received ReadOnly.
                Dim indici() As Short = {2, 3, 4, 5, 6, 8, 10}
                For Each indice In indici
                    GeneralGrid.Rows(indice).Cells(_valueColumnIndex).ReadOnly = Not flag3
                Next

                ' Every button-column cell is unlocked first, including the plain text cells of
                ' rows without a "..." button. The three lines after this must run after the loop,
                ' or the loop would undo their locks.
                For Each row In GeneralGrid.Rows
                    row.Cells(ButtonColumnIndex).ReadOnly = False
                Next

                ' The "..." buttons on rows 0, 1 and 3 follow Modifica_Abilitata alone. They do
                ' not follow flag3, so these buttons stay usable when only the
                ' CondizioneRispettoADatabase / LivelloPrivilegio test fails.
                GeneralGrid.Rows(0).Cells(ButtonColumnIndex).ReadOnly = Not DisplayState.FormStates(num).Modifica_Abilitata
                GeneralGrid.Rows(1).Cells(ButtonColumnIndex).ReadOnly = Not DisplayState.FormStates(num).Modifica_Abilitata
                GeneralGrid.Rows(3).Cells(ButtonColumnIndex).ReadOnly = Not DisplayState.FormStates(num).Modifica_Abilitata

            End If
            ' s is used both as the page Name and as the key for the lookup in Prop.TabPages(s)
            ' below, so the two must match.
            s = "MainSettings"

            ' The constructor argument sets Text to s, and the initializer then replaces Text with
            ' the localized caption. Name keeps the fixed key.
            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB0", Nothing))
            }
            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)

            ' The string indexer on TabPages looks pages up by Name and returns the first match.
            ' It finds the page just added only because Name was set to s and no other page uses
            ' that key.
            Prop.TabPages(s).Controls.Add(GeneralGrid)
            ' Called only after the grid sits on its page, so the handlers attach to a grid that
            ' already has its final rows, cells and enabled state.
            AddPropertyPageHandlers(GeneralGrid)
        End If

        ' The Scaling grid has no "..." buttons, so its button column is hidden rather than
        ' narrowed.
        If scalingflag Then
            Me.ScalingGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}
            AddHandler ScalingGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            ScalingGrid.Name = "ScalingGrid"

            ScalingGrid.Columns.Add("PropertyS", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            ScalingGrid.Columns.Add("ButtS", "")
            ScalingGrid.Columns(ButtonColumnIndex).Visible = False

            SetPropGridCommonProperties(ScalingGrid)
            ' Creates rows 0 to 15. Odd rows 1 to 13 are display-only and sit between editable
            ' even rows 0 to 14, and row 15 is an editable checkbox. All of these rows start
            ' hidden.
            ScalingGrid.Rows.Add(16)
            ScalingGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))
            ScalingGrid.Rows(0).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(0).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT129", Nothing))
            ScalingGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False
            ScalingGrid.Rows(0).Visible = False
            ' Rows 1, 3, 5, 7, 11 and 13 share the same display-only treatment: a read-only value,
            ' a shaded background and the regular font.
            ScalingGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT80", Nothing))
            ScalingGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = True
            ScalingGrid.Rows(1).Cells(_valueColumnIndex).Style.BackColor = ScalingGrid.RowHeadersDefaultCellStyle.BackColor
            ScalingGrid.Rows(1).Visible = False
            ScalingGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT81", Nothing))
            ScalingGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = True
            ScalingGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = ScalingGrid.RowHeadersDefaultCellStyle.BackColor
            ScalingGrid.Rows(3).Visible = False

            ScalingGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT82", Nothing))
            ScalingGrid.Rows(5).Cells(_valueColumnIndex).ReadOnly = True
            ScalingGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = ScalingGrid.RowHeadersDefaultCellStyle.BackColor
            ScalingGrid.Rows(5).Visible = False

            ScalingGrid.Rows(7).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT83", Nothing))
            ScalingGrid.Rows(7).Cells(_valueColumnIndex).ReadOnly = True
            ScalingGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = ScalingGrid.RowHeadersDefaultCellStyle.BackColor
            ScalingGrid.Rows(7).Visible = False

            ScalingGrid.Rows(9).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT84", Nothing))
            ' Row 9 holds a read-only combo with the six LISTCONVDTB entries, and the first entry
            ' is selected. It sits directly above row 10, whose editable combo has the same number
            ' of LISTCONV entries. Code that maps an item index to a value must keep the two lists
            ' the same length.
            Dim cella7 = New DataGridViewComboBoxCell()
            cella7.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONVDTB0", Nothing)))
            cella7.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONVDTB1", Nothing)))
            cella7.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONVDTB2", Nothing)))
            cella7.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONVDTB3", Nothing)))
            cella7.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONVDTB4", Nothing)))
            cella7.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONVDTB5", Nothing)))
            cella7.Value = cella7.Items(0).ToString

            ScalingGrid.Rows(9).Cells(_valueColumnIndex) = cella7
            ScalingGrid.Rows(9).Cells(_valueColumnIndex).ReadOnly = True
            ScalingGrid.Rows(9).Visible = False
            ScalingGrid.Rows(11).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT90", Nothing))
            ScalingGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = True
            ScalingGrid.Rows(11).Cells(_valueColumnIndex).Style.BackColor = ScalingGrid.RowHeadersDefaultCellStyle.BackColor
            ScalingGrid.Rows(11).Visible = False

            ScalingGrid.Rows(13).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT92", Nothing))
            ScalingGrid.Rows(13).Cells(_valueColumnIndex).ReadOnly = True
            ScalingGrid.Rows(13).Cells(_valueColumnIndex).Style.BackColor = ScalingGrid.RowHeadersDefaultCellStyle.BackColor
            ScalingGrid.Rows(13).Visible = False
            ScalingGrid.Rows(2).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(2).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT85", Nothing))
            ScalingGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False

            ScalingGrid.Rows(2).Visible = False
            ScalingGrid.Rows(4).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(4).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT86", Nothing))
            ScalingGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = False

            ScalingGrid.Rows(4).Visible = False

            ScalingGrid.Rows(6).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(6).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(6).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT87", Nothing))
            ScalingGrid.Rows(6).Cells(_valueColumnIndex).ReadOnly = False

            ScalingGrid.Rows(6).Visible = False
            ScalingGrid.Rows(8).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(8).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(8).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT88", Nothing))
            ScalingGrid.Rows(8).Cells(_valueColumnIndex).ReadOnly = False

            ScalingGrid.Rows(8).Visible = False
            ScalingGrid.Rows(10).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(10).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(10).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT89", Nothing))
            ' This is the editable counterpart of row 9. Its six LISTCONV items default to the
            ' first entry, and the value must stay one of these item strings.
            Dim cella8 = New DataGridViewComboBoxCell()
            cella8.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONV0", Nothing)))
            cella8.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONV1", Nothing)))
            cella8.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONV2", Nothing)))
            cella8.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONV3", Nothing)))
            cella8.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONV4", Nothing)))
            cella8.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LISTCONV5", Nothing)))
            cella8.Value = cella8.Items(0).ToString

            ScalingGrid.Rows(10).Cells(_valueColumnIndex) = cella8
            ScalingGrid.Rows(10).Cells(_valueColumnIndex).ReadOnly = False
            ScalingGrid.Rows(10).Visible = False
            ScalingGrid.Rows(12).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(12).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(12).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT91", Nothing))
            ScalingGrid.Rows(12).Cells(_valueColumnIndex).ReadOnly = False

            ScalingGrid.Rows(12).Visible = False
            ScalingGrid.Rows(14).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(14).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(14).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT93", Nothing))
            ScalingGrid.Rows(14).Cells(_valueColumnIndex).ReadOnly = False

            ScalingGrid.Rows(14).Visible = False
            ScalingGrid.Rows(15).HeaderCell.Style.Font = BaseFont
            ScalingGrid.Rows(15).DefaultCellStyle.Font = BaseFont
            ScalingGrid.Rows(15).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT94", Nothing))
            ' The last Scaling row is an editable checkbox. It is the only non-text, non-combo
            ' value on this page.
            Dim cella9 = New DataGridViewCheckBoxCell()

            ScalingGrid.Rows(15).Cells(_valueColumnIndex) = cella9
            ScalingGrid.Rows(15).Cells(_valueColumnIndex).ReadOnly = False
            ScalingGrid.Rows(15).Visible = False

            flag = num > -1
            If flag Then
                ' Unlike the main grid, this page is gated as a whole. Enabled uses the full
                ' flag3-style test: Modifica_Abilitata And (CondizioneRispettoADatabase <> 2 Or
                ' LivelloPrivilegio > 1). For example, CondizioneRispettoADatabase 2 with
                ' LivelloPrivilegio 1 disables every row of the page, including the editable ones.
                ScalingGrid.Enabled = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
            End If


            s = "Scaling"

            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB1", Nothing))
            }
            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)

            Prop.TabPages(s).Controls.Add(ScalingGrid)
            AddPropertyPageHandlers(ScalingGrid)
        End If

        If lookflag Then
            ' The Look grid keeps its button column visible and narrow, because five of its rows
            ' carry "..." buttons.
            Me.ColorGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}

            AddHandler ColorGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            ColorGrid.Name = "LookGrid"
            ColorGrid.Columns.Add("PropertyL", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            ColorGrid.Columns.Add("ButtL", "")
            ColorGrid.Columns(ButtonColumnIndex).Width = 30

            SetPropGridCommonProperties(ColorGrid)
            ' Creates rows 0 to 13. Rows 1, 3, 5, 7 and 9 have read-only values edited through a
            ' "..." button. Rows 10 to 13 are two pairs of combos, CHK3/CHK4 on rows 10 and 11 and
            ' CHK5/CHK6 on rows 12 and 13. The other even rows are shaded display rows. All rows
            ' start hidden.
            ColorGrid.Rows.Add(14)


            ColorGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))
            ColorGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT95", Nothing))
            ColorGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = True

            ColorGrid.Rows(0).Visible = False
            ColorGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT96", Nothing))
            ColorGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = True
            ColorGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = ColorGrid.RowHeadersDefaultCellStyle.BackColor

            ColorGrid.Rows(2).Visible = False
            ColorGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT97", Nothing))
            ColorGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = True
            ColorGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = ColorGrid.RowHeadersDefaultCellStyle.BackColor

            ColorGrid.Rows(4).Visible = False

            ColorGrid.Rows(6).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT98", Nothing))
            ColorGrid.Rows(6).Cells(_valueColumnIndex).ReadOnly = True
            ColorGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = ColorGrid.RowHeadersDefaultCellStyle.BackColor

            ColorGrid.Rows(6).Visible = False


            ColorGrid.Rows(8).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT99", Nothing))
            ColorGrid.Rows(8).Cells(_valueColumnIndex).ReadOnly = True
            ColorGrid.Rows(8).Cells(_valueColumnIndex).Style.BackColor = ColorGrid.RowHeadersDefaultCellStyle.BackColor

            ColorGrid.Rows(8).Visible = False
            ColorGrid.Rows(10).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT100", Nothing))
            ColorGrid.Rows(10).Cells(_valueColumnIndex).ReadOnly = True
            Dim cella14 = New DataGridViewComboBoxCell()
            cella14.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK3", Nothing)))
            cella14.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK4", Nothing)))
            ' With two items, Items(1) is the second entry, CHK4. Row 11 uses the same default,
            ' and rows 12 and 13 both default to CHK6.
            cella14.Value = cella14.Items(1).ToString
            ColorGrid.Rows(10).Cells(_valueColumnIndex) = cella14


            ColorGrid.Rows(10).Visible = False

            ColorGrid.Rows(12).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT101", Nothing))
            ColorGrid.Rows(12).Cells(_valueColumnIndex).ReadOnly = True
            ColorGrid.Rows(12).Cells(_valueColumnIndex).Style.BackColor = ColorGrid.RowHeadersDefaultCellStyle.BackColor


            Dim cella15 = New DataGridViewComboBoxCell()
            cella15.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK5", Nothing)))
            cella15.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK6", Nothing)))
            cella15.Value = cella15.Items(1).ToString
            ColorGrid.Rows(12).Cells(_valueColumnIndex) = cella15

            ColorGrid.Rows(12).Visible = False

            ColorGrid.Rows(1).HeaderCell.Style.Font = BaseFont
            ColorGrid.Rows(1).DefaultCellStyle.Font = BaseFont
            ColorGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT102", Nothing))
            ColorGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = True
            ColorGrid.Rows(1).Visible = False

            ' Row 1's value is read-only and bold, so the "..." button beside it is the only cell
            ' on this row the user can act on. Rows 3, 5, 7 and 9 repeat the pattern, each with
            ' its own new button cell.
            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella16 = btn
            ColorGrid.Rows(1).Cells(ButtonColumnIndex) = cella16

            ColorGrid.Rows(3).HeaderCell.Style.Font = BaseFont
            ColorGrid.Rows(3).DefaultCellStyle.Font = BaseFont
            ColorGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT103", Nothing))
            ColorGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = True
            ColorGrid.Rows(3).Visible = False

            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella17 = btn
            ColorGrid.Rows(3).Cells(ButtonColumnIndex) = cella17

            ColorGrid.Rows(5).HeaderCell.Style.Font = BaseFont
            ColorGrid.Rows(5).DefaultCellStyle.Font = BaseFont
            ColorGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT104", Nothing))
            ColorGrid.Rows(5).Cells(_valueColumnIndex).ReadOnly = True

            ColorGrid.Rows(5).Visible = False
            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella18 = btn
            ColorGrid.Rows(5).Cells(ButtonColumnIndex) = cella18

            ColorGrid.Rows(7).HeaderCell.Style.Font = BaseFont
            ColorGrid.Rows(7).DefaultCellStyle.Font = BaseFont
            ColorGrid.Rows(7).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT105", Nothing))
            ColorGrid.Rows(7).Cells(_valueColumnIndex).ReadOnly = True

            ColorGrid.Rows(7).Visible = False

            btn = New DataGridViewButtonCell()
            btn.Value = "..."

            Dim cella19 = btn
            ColorGrid.Rows(7).Cells(ButtonColumnIndex) = cella19



            ColorGrid.Rows(9).HeaderCell.Style.Font = BaseFont
            ColorGrid.Rows(9).DefaultCellStyle.Font = BaseFont
            ColorGrid.Rows(9).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT106", Nothing))
            ColorGrid.Rows(9).Cells(_valueColumnIndex).ReadOnly = True

            ColorGrid.Rows(9).Visible = False

            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella20 = btn
            ColorGrid.Rows(9).Cells(ButtonColumnIndex) = cella20


            ColorGrid.Rows(11).HeaderCell.Style.Font = BaseFont
            ColorGrid.Rows(11).DefaultCellStyle.Font = BaseFont
            ColorGrid.Rows(11).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT107", Nothing))

            ' Row 11 offers the same CHK3/CHK4 choices as row 10 and is explicitly editable.
            ' ReadOnly is set after the combo is placed so that the flag lands on the new cell.
            Dim cella21 = New DataGridViewComboBoxCell()
            cella21.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK3", Nothing)))
            cella21.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK4", Nothing)))
            cella21.Value = cella21.Items(1).ToString
            ColorGrid.Rows(11).Cells(_valueColumnIndex) = cella21

            ColorGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = False
            ColorGrid.Rows(11).Visible = False

            ColorGrid.Rows(13).HeaderCell.Style.Font = BaseFont
            ColorGrid.Rows(13).DefaultCellStyle.Font = BaseFont
            ColorGrid.Rows(13).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT108", Nothing))

            ' Row 13 mirrors row 12 with the CHK5/CHK6 choices, defaulting to the second item, and
            ' it is set editable after the cell swap.
            Dim cella22 = New DataGridViewComboBoxCell()
            cella22.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK5", Nothing)))
            cella22.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK6", Nothing)))
            cella22.Value = cella22.Items(1).ToString
            ColorGrid.Rows(13).Cells(_valueColumnIndex) = cella22

            ColorGrid.Rows(13).Cells(_valueColumnIndex).ReadOnly = False

            ColorGrid.Rows(13).Visible = False

            flag = num > -1
            If flag Then
                ColorGrid.Enabled = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
            End If

            s = "Look"

            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB2", Nothing))
            }
            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)

            Prop.TabPages(s).Controls.Add(ColorGrid)
            AddPropertyPageHandlers(ColorGrid)
        End If
        If ledflag Then
            ' The Led grid, held in BitGrid, has no buttons and hides its button column.
            Me.BitGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}
            AddHandler BitGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            BitGrid.Name = "LedGrid"

            BitGrid.Columns.Add("PropertyLed", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            BitGrid.Columns.Add("ButtLed", "")
            BitGrid.Columns(ButtonColumnIndex).Visible = False

            SetPropGridCommonProperties(BitGrid)
            ' Creates rows 0 to 8. Row 0 holds a six-item LED colour combo, row 1 a five-item
            ' ALARMBETWEEN combo, and rows 4 and 6 hold checkboxes. The rest are free text, and
            ' every row starts hidden.
            BitGrid.Rows.Add(9)


            BitGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))
            BitGrid.Rows(0).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(0).DefaultCellStyle.Font = BaseFont

            BitGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT109", Nothing))

            ' The six LED_ entries are added in a fixed order, and the first one is the default.
            ' Any code that maps between the stored value and these items depends on this order.
            Dim cella23 = New DataGridViewComboBoxCell()
            cella23.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LED_RED", Nothing)))
            cella23.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LED_ORANGE", Nothing)))
            cella23.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LED_YELLOW", Nothing)))
            cella23.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LED_GREEN", Nothing)))
            cella23.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LED_BLUE", Nothing)))
            cella23.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "LED_MAGENTA", Nothing)))
            cella23.Value = cella23.Items(0).ToString
            BitGrid.Rows(0).Cells(_valueColumnIndex) = cella23
            BitGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False

            BitGrid.Rows(0).Visible = False
            ' Row 8 is configured here, between rows 0 and 1. Rows are addressed only by index, so
            ' the order of these blocks does not affect the layout.
            BitGrid.Rows(8).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(8).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(8).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT130", Nothing))

            BitGrid.Rows(8).Cells(_valueColumnIndex).ReadOnly = False

            BitGrid.Rows(8).Visible = False

            BitGrid.Rows(1).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(1).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT110", Nothing))

            ' ALARMBETWEEN0 to ALARMBETWEEN4 give five choices, and the first is the default.
            ' Their position in Items is what any selected index refers to.
            Dim cella24 = New DataGridViewComboBoxCell()
            cella24.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "ALARMBETWEEN0", Nothing)))
            cella24.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "ALARMBETWEEN1", Nothing)))
            cella24.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "ALARMBETWEEN2", Nothing)))
            cella24.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "ALARMBETWEEN3", Nothing)))
            cella24.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "ALARMBETWEEN4", Nothing)))
            cella24.Value = cella24.Items(0).ToString
            BitGrid.Rows(1).Cells(_valueColumnIndex) = cella24
            BitGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False

            BitGrid.Rows(1).Visible = False
            BitGrid.Rows(2).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(2).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT111", Nothing))
            BitGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False
            BitGrid.Rows(2).Visible = False

            BitGrid.Rows(3).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(3).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT112", Nothing))
            BitGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = False
            BitGrid.Rows(3).Visible = False

            BitGrid.Rows(4).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(4).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT125", Nothing))
            Dim cella25 = New DataGridViewCheckBoxCell()

            BitGrid.Rows(4).Cells(_valueColumnIndex) = cella25
            BitGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = False

            BitGrid.Rows(4).Visible = False

            BitGrid.Rows(5).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(5).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT113", Nothing))
            BitGrid.Rows(5).Cells(_valueColumnIndex).ReadOnly = False
            BitGrid.Rows(5).Visible = False

            BitGrid.Rows(6).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(6).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(6).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT126", Nothing))
            Dim cella26 = New DataGridViewCheckBoxCell()

            BitGrid.Rows(6).Cells(_valueColumnIndex) = cella26
            BitGrid.Rows(6).Cells(_valueColumnIndex).ReadOnly = False
            BitGrid.Rows(6).Visible = False

            BitGrid.Rows(7).HeaderCell.Style.Font = BaseFont
            BitGrid.Rows(7).DefaultCellStyle.Font = BaseFont
            BitGrid.Rows(7).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT128", Nothing))
            BitGrid.Rows(7).Cells(_valueColumnIndex).ReadOnly = False

            BitGrid.Rows(7).Visible = False
            flag = num > -1
            If flag Then
                BitGrid.Enabled = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
            End If

            s = "Led"

            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB3", Nothing))
            }
            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)

            Prop.TabPages(s).Controls.Add(BitGrid)
            AddPropertyPageHandlers(BitGrid)
        End If

        ' The page is built only when gaugeflag is True and the active form's LivelloPrivilegio
        ' equals exactly 1. AndAlso short-circuits, so DisplayState.DisplayForms(num) is not read
        ' when gaugeflag is False.
        If gaugeflag AndAlso DisplayState.DisplayForms(num).LivelloPrivilegio = 1 Then
            Me._gaugeGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}
            AddHandler _gaugeGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            _gaugeGrid.Name = "GaugeGrid"

            _gaugeGrid.Columns.Add("PropertyGauge", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            _gaugeGrid.Columns.Add("ButtGauge", "")

            _gaugeGrid.Columns(ButtonColumnIndex).Visible = False

            SetPropGridCommonProperties(_gaugeGrid)

            _gaugeGrid.Rows.Add(14)

            _gaugeGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))

            _gaugeGrid.Rows(0).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(0).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT170", Nothing))

            Dim cella27 = New DataGridViewComboBoxCell()
            cella27.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "GAUGETYPE0", Nothing)))
            cella27.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "GAUGETYPE1", Nothing)))
            cella27.Value = cella27.Items(0).ToString
            _gaugeGrid.Rows(0).Cells(_valueColumnIndex) = cella27

            _gaugeGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False

            ' Rows 0 to 2 (type combo, orientation combo and checkbox) are the only gauge rows
            ' whose visibility is decided here. They follow
            ' CalibrationWindowLoader.ExtendedGaugeEnabled, while rows 3 to 13 all start hidden.
            _gaugeGrid.Rows(0).Visible = CalibrationWindowLoader.ExtendedGaugeEnabled

            _gaugeGrid.Rows(1).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(1).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT171", Nothing))

            Dim cella28 = New DataGridViewComboBoxCell()
            cella28.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "ORIENTATION0", Nothing)))
            cella28.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "ORIENTATION1", Nothing)))
            cella28.Value = cella28.Items(0).ToString

            _gaugeGrid.Rows(1).Cells(_valueColumnIndex) = cella28
            _gaugeGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False

            _gaugeGrid.Rows(1).Visible = CalibrationWindowLoader.ExtendedGaugeEnabled

            _gaugeGrid.Rows(2).HeaderCell.Style.Font = BaseFont

            _gaugeGrid.Rows(2).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT172", Nothing))

            _gaugeGrid.Rows(2).Visible = CalibrationWindowLoader.ExtendedGaugeEnabled
            Dim cella6 = New DataGridViewCheckBoxCell()
            _gaugeGrid.Rows(2).Cells(_valueColumnIndex) = cella6
            _gaugeGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False


            _gaugeGrid.Rows(3).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(3).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT140", Nothing))
            _gaugeGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = False
            _gaugeGrid.Rows(3).Visible = False

            ' Rows 8 and 10 are display-only and shaded, and each sits next to an editable row (9
            ' and 11).
            _gaugeGrid.Rows(8).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT155", Nothing))
            _gaugeGrid.Rows(8).Cells(_valueColumnIndex).Style.BackColor = _gaugeGrid.RowHeadersDefaultCellStyle.BackColor
            _gaugeGrid.Rows(8).Cells(_valueColumnIndex).ReadOnly = True
            _gaugeGrid.Rows(8).Visible = False

            _gaugeGrid.Rows(9).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(9).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(9).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT156", Nothing))

            _gaugeGrid.Rows(9).Cells(_valueColumnIndex).ReadOnly = False
            _gaugeGrid.Rows(9).Visible = False

            _gaugeGrid.Rows(10).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT157", Nothing))
            _gaugeGrid.Rows(10).Cells(_valueColumnIndex).Style.BackColor = _gaugeGrid.RowHeadersDefaultCellStyle.BackColor
            _gaugeGrid.Rows(10).Cells(_valueColumnIndex).ReadOnly = True
            _gaugeGrid.Rows(10).Visible = False

            _gaugeGrid.Rows(11).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(11).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(11).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT158", Nothing))

            _gaugeGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = False
            _gaugeGrid.Rows(11).Visible = False



            _gaugeGrid.Rows(4).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(4).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT141", Nothing))
            _gaugeGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = False

            _gaugeGrid.Rows(4).Visible = False

            _gaugeGrid.Rows(5).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(5).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT142", Nothing))
            _gaugeGrid.Rows(5).Cells(_valueColumnIndex).ReadOnly = False

            _gaugeGrid.Rows(5).Visible = False

            _gaugeGrid.Rows(6).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(6).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(6).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT143", Nothing))
            _gaugeGrid.Rows(6).Cells(_valueColumnIndex).ReadOnly = False
            _gaugeGrid.Rows(6).Visible = False

            _gaugeGrid.Rows(7).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(7).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(7).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT144", Nothing))
            _gaugeGrid.Rows(7).Cells(_valueColumnIndex).ReadOnly = False

            _gaugeGrid.Rows(7).Visible = False
            _gaugeGrid.Rows(12).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(12).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(12).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT146", Nothing))
            _gaugeGrid.Rows(12).Cells(_valueColumnIndex).ReadOnly = False
            _gaugeGrid.Rows(12).Visible = False

            _gaugeGrid.Rows(13).HeaderCell.Style.Font = BaseFont
            _gaugeGrid.Rows(13).DefaultCellStyle.Font = BaseFont
            _gaugeGrid.Rows(13).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT145", Nothing))

            _gaugeGrid.Rows(13).Cells(_valueColumnIndex).ReadOnly = False

            _gaugeGrid.Rows(13).Visible = False

            flag = num > -1
            If flag Then
                ' Inside this branch LivelloPrivilegio is 1, so the "> 1" term is False. Enabled
                ' therefore reduces to Modifica_Abilitata And CondizioneRispettoADatabase <> 2.
                ' For example, CondizioneRispettoADatabase 2 always disables this page.
                _gaugeGrid.Enabled = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
            End If
            s = "Gauge"

            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB6", Nothing))
            }

            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)
            Prop.TabPages(s).Controls.Add(_gaugeGrid)
            AddPropertyPageHandlers(_gaugeGrid)
        End If
        If potflag Then
            ' The Pot grid, held in CalibrationGrid, keeps a narrow visible button column for the
            ' "..." button on row 12.
            Me.CalibrationGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}
            AddHandler CalibrationGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            CalibrationGrid.Name = "PotGrid"

            CalibrationGrid.Columns.Add("PropertyPot", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            CalibrationGrid.Columns.Add("ButtPot", "")
            CalibrationGrid.Columns(ButtonColumnIndex).Width = 30

            SetPropGridCommonProperties(CalibrationGrid)
            ' Creates rows 0 to 13, all hidden. Rows 6/7 and 8/9 share header texts TXT119 and
            ' TXT115, each pairing a shaded read-only row with an editable one. Rows 2 and 4 are
            ' display rows before editable rows 3 and 5.
            CalibrationGrid.Rows.Add(14)


            CalibrationGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))
            CalibrationGrid.Rows(0).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(0).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT114", Nothing))

            ' Names such as cella1 and cella2 are reused from the main-settings block. This
            ' compiles because a Dim inside an If block is scoped to that block, so each one is a
            ' new variable.
            Dim cella1 = New DataGridViewComboBoxCell()
            cella1.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "OPT10", Nothing)))
            cella1.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "OPT11", Nothing)))
            cella1.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "OPT12", Nothing)))
            cella1.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "OPT13", Nothing)))
            cella1.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "OPT14", Nothing)))
            cella1.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "OPT15", Nothing)))
            cella1.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "OPT16", Nothing)))
            cella1.Value = cella1.Items(0).ToString
            ' Row 0 offers the seven OPT10 to OPT16 entries with the first selected. The item
            ' order defines the index that any selection refers to.
            CalibrationGrid.Rows(0).Cells(_valueColumnIndex) = cella1
            CalibrationGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(0).Visible = False
            CalibrationGrid.Rows(8).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT115", Nothing))
            Dim cella2 = New DataGridViewCheckBoxCell()
            ' Row 8's checkbox is read-only and shaded, while row 9 below carries the same header
            ' with an editable checkbox.
            CalibrationGrid.Rows(8).Cells(_valueColumnIndex) = cella2
            CalibrationGrid.Rows(8).Cells(_valueColumnIndex).ReadOnly = True
            CalibrationGrid.Rows(8).Cells(_valueColumnIndex).Style.BackColor = CalibrationGrid.RowHeadersDefaultCellStyle.BackColor
            CalibrationGrid.Rows(8).Visible = False

            CalibrationGrid.Rows(9).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(9).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(9).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT115", Nothing))

            Dim cella3 = New DataGridViewCheckBoxCell()
            CalibrationGrid.Rows(9).Cells(_valueColumnIndex) = cella3
            CalibrationGrid.Rows(9).Cells(_valueColumnIndex).ReadOnly = False

            CalibrationGrid.Rows(9).Visible = False

            ' ReadOnly and Visible for row 1 are set here and again after the combo replaces the
            ' cell. Only the later pair applies to the cell that ends up in the grid.
            CalibrationGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(1).Visible = False
            CalibrationGrid.Rows(1).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(1).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT116", Nothing))
            Dim cella4 = New DataGridViewComboBoxCell()
            cella4.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK2", Nothing)))
            cella4.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "CHK1", Nothing)))
            ' CHK2 is added before CHK1, so Items(1) makes the CHK1 text the default.
            cella4.Value = cella4.Items(1).ToString
            CalibrationGrid.Rows(1).Cells(_valueColumnIndex) = cella4
            CalibrationGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(1).Visible = False

            CalibrationGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT166", Nothing))
            CalibrationGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = CalibrationGrid.RowHeadersDefaultCellStyle.BackColor
            CalibrationGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = True
            CalibrationGrid.Rows(2).Visible = False

            CalibrationGrid.Rows(3).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(3).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT36", Nothing))

            CalibrationGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(3).Visible = False

            CalibrationGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT167", Nothing))
            CalibrationGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = CalibrationGrid.RowHeadersDefaultCellStyle.BackColor
            CalibrationGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = True
            CalibrationGrid.Rows(4).Visible = False

            CalibrationGrid.Rows(5).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(5).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT37", Nothing))

            CalibrationGrid.Rows(5).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(5).Visible = False
            CalibrationGrid.Rows(6).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT119", Nothing))
            CalibrationGrid.Rows(6).Cells(_valueColumnIndex).ReadOnly = True
            CalibrationGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = CalibrationGrid.RowHeadersDefaultCellStyle.BackColor

            CalibrationGrid.Rows(6).Visible = False

            CalibrationGrid.Rows(7).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(7).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(7).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT119", Nothing))
            CalibrationGrid.Rows(7).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(7).Visible = False

            CalibrationGrid.Rows(11).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(11).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(11).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT120", Nothing))

            Dim cella5 = New DataGridViewCheckBoxCell()
            CalibrationGrid.Rows(11).Cells(_valueColumnIndex) = cella5
            CalibrationGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(11).Visible = False

            CalibrationGrid.Rows(10).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(10).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(10).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT121", Nothing))

            Dim cella6 = New DataGridViewCheckBoxCell()
            CalibrationGrid.Rows(10).Cells(_valueColumnIndex) = cella6
            CalibrationGrid.Rows(10).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(10).Visible = False

            CalibrationGrid.Rows(12).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(12).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(12).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT122", Nothing))

            CalibrationGrid.Rows(12).Cells(_valueColumnIndex).ReadOnly = False
            CalibrationGrid.Rows(12).Visible = False

            ' Row 12 has an editable value and a "..." button beside it. It is the only button row
            ' on the Pot page.
            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella7 = btn
            CalibrationGrid.Rows(12).Cells(ButtonColumnIndex) = cella7

            CalibrationGrid.Rows(13).HeaderCell.Style.Font = BaseFont
            CalibrationGrid.Rows(13).DefaultCellStyle.Font = BaseFont
            CalibrationGrid.Rows(13).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TXT123", Nothing))
            Dim cella8 = New DataGridViewComboBoxCell()
            ' n counts the LISTCORRTDTB keys from 0 upward. Format(n, "#0") gives "0", "1", … "10"
            ' with no padding, so the keys read LISTCORRTDTB0, LISTCORRTDTB1 and so on. Because n
            ' is a Byte, it bounds how many keys can be enumerated.
            Dim n = CByte(0)
            Dim itemFound = False
            Dim dummy As String = ""
            ' The first lookup happens before the loop so that itemFound already describes key 0.
            ' The loop relies on GetMenuItem updating itemFound through its last argument; it adds
            ' the entry just found, then probes the next key, and stops at the first missing
            ' number.
            dummy = CommonModuleAC.GetMenuItem(MdiController.LanguageDataSet, "frmProp", DisplayState.TitleText, "LISTCORRTDTB" & Format(n, "#0"), "", Nothing, itemFound)
            Do While itemFound
                cella8.Items.Add(dummy)
                n += CByte(1)
                dummy = CommonModuleAC.GetMenuItem(MdiController.LanguageDataSet, "frmProp", DisplayState.TitleText, "LISTCORRTDTB" & Format(n, "#0"), "", Nothing, itemFound)
            Loop
            ' Items(1) requires at least two keys, LISTCORRTDTB0 and LISTCORRTDTB1, in the
            ' language data. With fewer items, the ObjectCollection indexer throws
            ' ArgumentOutOfRangeException.
            cella8.Value = cella8.Items(1).ToString
            CalibrationGrid.Rows(13).Cells(_valueColumnIndex) = cella8
            ' The correction-type combo is read-only here, so its default second entry cannot be
            ' changed from this cell. The tooltip is the only extra hint attached to it.
            CalibrationGrid.Rows(13).Cells(_valueColumnIndex).ReadOnly = True
            CalibrationGrid.Rows(13).Cells(_valueColumnIndex).ToolTipText = MdiController.GetLocalizedText("frmProp", "TOOLTIP_CORRECTIONTYPE", Nothing)
            CalibrationGrid.Rows(13).Visible = False
            flag = num > -1
            If flag Then
                CalibrationGrid.Enabled = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
            End If

            s = "Pot"

            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB4", Nothing))
            }
            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)
            Prop.TabPages(s).Controls.Add(CalibrationGrid)
            AddPropertyPageHandlers(CalibrationGrid)
        End If
        If commandFlag Then
            ' The Command grid shows its rows and button column, unlike most other pages, which
            ' start hidden.
            Me.CommandGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}
            AddHandler CommandGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            CommandGrid.Name = "CommandGrid"
            CommandGrid.Columns.Add("PropertyCommand", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            CommandGrid.Columns.Add("ButtM", "")
            CommandGrid.Columns(ButtonColumnIndex).Width = 30
            ' Visible is set explicitly even though the column was just added, making this grid's
            ' button column visible regardless of the defaults.
            CommandGrid.Columns(ButtonColumnIndex).Visible = True
            SetPropGridCommonProperties(CommandGrid)
            CommandGrid.Rows.Add(7)

            CommandGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))


            'riga 0
            CommandGrid.Rows(0).HeaderCell.Style.Font = BaseFont
            CommandGrid.Rows(0).DefaultCellStyle.Font = BaseFont
            CommandGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_COMMANDENABLE", Nothing))

            Dim cella9 = New DataGridViewCheckBoxCell()
            CommandGrid.Rows(0).Cells(_valueColumnIndex) = cella9
            CommandGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False
            ' Rows 0 to 4 are visible from the start, row 5 and row 6 are hidden, and the
            ' page-wide Enabled gate below still applies to all of them.
            CommandGrid.Rows(0).Visible = True

            'riga 1
            CommandGrid.Rows(1).HeaderCell.Style.Font = BaseFont
            CommandGrid.Rows(1).DefaultCellStyle.Font = BaseFont
            CommandGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_COMMANDVALUE_ON", Nothing))
            CommandGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False
            CommandGrid.Rows(1).Visible = True

            'riga 2
            CommandGrid.Rows(2).HeaderCell.Style.Font = BaseFont
            CommandGrid.Rows(2).DefaultCellStyle.Font = BaseFont
            CommandGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_COMMANDVALUE_OFF", Nothing))
            CommandGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False
            CommandGrid.Rows(2).Visible = True

            'riga 3
            CommandGrid.Rows(3).HeaderCell.Style.Font = BaseFont
            CommandGrid.Rows(3).DefaultCellStyle.Font = BaseFont
            CommandGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_COMMANDIMAGE_TYPE", Nothing))
            Dim cella10 = New DataGridViewComboBoxCell()
            cella10.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "COMMANDIMAGE_BUTTON", Nothing)))
            cella10.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "COMMANDIMAGE_SWITCH", Nothing)))
            ' COMMANDIMAGE_BUTTON is added first, so Items(0) makes it the default image type.
            cella10.Value = cella10.Items(0).ToString
            CommandGrid.Rows(3).Cells(_valueColumnIndex) = cella10
            CommandGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = False
            CommandGrid.Rows(3).Visible = True

            'riga 4
            CommandGrid.Rows(4).HeaderCell.Style.Font = BaseFont
            CommandGrid.Rows(4).DefaultCellStyle.Font = BaseFont
            CommandGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_COMMANDSHORTCUT", Nothing))
            Dim cella11 = New DataGridViewComboBoxCell()

            ' argomenti(0) declares a one-element array, because VB array bounds are inclusive.
            ' The same slot is overwritten on each pass and passed to GetLocalizedText as the
            ' argument for the COMMANDSHORTCUT text.
            Dim argomenti(0) As String
            cella11.Items.Add("-")
            Dim i As Integer
            ' Produces ten items: "-" at index 0, then the COMMANDSHORTCUT text for "1" to "9" at
            ' indexes 1 to 9. "-" stays the default, so the selected index equals the number, and
            ' 0 means no shortcut.
            For i = 1 To 9
                argomenti(0) = Trim(Str(i))
                cella11.Items.Add(Trim(MdiController.GetLocalizedText("frmProp", "COMMANDSHORTCUT", argomenti)))
            Next

            cella11.Value = cella11.Items(0).ToString
            CommandGrid.Rows(4).Cells(_valueColumnIndex) = cella11
            CommandGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = False
            CommandGrid.Rows(4).Visible = True

            'riga 5
            CommandGrid.Rows(5).HeaderCell.Style.Font = BaseFont
            CommandGrid.Rows(5).DefaultCellStyle.Font = BaseFont
            CommandGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_COMMANDSIZE", Nothing))
            CommandGrid.Rows(5).Cells(_valueColumnIndex).ReadOnly = False
            ' Row 5 is the only one of the first six Command rows created hidden.
            CommandGrid.Rows(5).Visible = False

            'riga 6
            CommandGrid.Rows(6).HeaderCell.Style.Font = BaseFont
            CommandGrid.Rows(6).DefaultCellStyle.Font = BaseFont
            CommandGrid.Rows(6).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_COMMANDHUE", Nothing))

            ' Row 6 gets a "..." button, while its value cell is read-only and coloured to preview
            ' the current CommandHue.
            btn = New DataGridViewButtonCell()
            btn.Value = "..."
            Dim cella24 = btn
            CommandGrid.Rows(6).Cells(ButtonColumnIndex) = cella24

            ' Both the resource image and its hue-shifted copy are disposed at End Using. The
            ' stored BackColor is a Color value, so it stays valid after the images are released.
            Using pressedImg = My.Resources.pressedQFlat, shiftedImg = ChangeHue(DisplayWindowManager.CurrentWindow.CommandHue, pressedImg)
                ' The sample region comes from quarter and half fractions of the image size,
                ' truncated by CInt with banker's rounding. For example, a 64×64 image gives 16,
                ' 32, 16 and 32, and a width of 50 gives CInt(12.5) = 12 and 25.
                CommandGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = GetAverageColor(shiftedImg, CInt(pressedImg.Width * 0.25), CInt(pressedImg.Width * 0.5), CInt(pressedImg.Height * 0.25), CInt(pressedImg.Height * 0.5))
            End Using
            ' The raw CommandHue is kept in the cell value, so the swatch colour and the stored
            ' number come from the same property.
            CommandGrid.Rows(6).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CommandHue
            CommandGrid.Rows(6).Cells(_valueColumnIndex).ReadOnly = True
            CommandGrid.Rows(6).Visible = False

            flag = num > -1
            If flag Then
                CommandGrid.Enabled = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
            End If

            s = "CommandP"

            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB5", Nothing))
            }
            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)
            Prop.TabPages(s).Controls.Add(CommandGrid)
            AddPropertyPageHandlers(CommandGrid)
        End If
        If customSliderSettingsFlag Then
            ' The custom slider grid has no buttons and hides its button column. Four of its five
            ' rows are visible from the start.
            Me.SliderGrid = New DBDataGridView With {.Font = New Font(Me.Font.FontFamily, GetCustomFontSize(DisplayState.ScaleFactor))}
            AddHandler SliderGrid.CurrentCellDirtyStateChanged, AddressOf HandleCurrentCellDirty
            SliderGrid.Name = "CustomSliderSettingsGrid"
            ' The column names repeat those of other grids, which is allowed because each name
            ' only needs to be unique within its own grid.
            SliderGrid.Columns.Add("PropertyCommand", Trim(MdiController.GetLocalizedText("frmProp", "COL_PROP", Nothing)))
            SliderGrid.Columns.Add("ButtCommand", "")
            SliderGrid.Columns(ButtonColumnIndex).Visible = False
            SetPropGridCommonProperties(SliderGrid)
            ' Creates rows 0 to 4. Rows 0, 1, 2 and 4 hold visible checkboxes, and row 3 holds a
            ' hidden text value.
            SliderGrid.Rows.Add(5)

            SliderGrid.TopLeftHeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "COL_NAME", Nothing))

            'riga 0
            SliderGrid.Rows(0).HeaderCell.Style.Font = BaseFont
            SliderGrid.Rows(0).DefaultCellStyle.Font = BaseFont
            SliderGrid.Rows(0).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_CUSTOMSLIDERMANAGEMENT", Nothing))

            Dim cella22 = New DataGridViewCheckBoxCell()
            SliderGrid.Rows(0).Cells(_valueColumnIndex) = cella22
            SliderGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False
            SliderGrid.Rows(0).Visible = True

            'riga 1
            SliderGrid.Rows(1).HeaderCell.Style.Font = BaseFont
            SliderGrid.Rows(1).DefaultCellStyle.Font = BaseFont
            SliderGrid.Rows(1).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_CUSTOMSLIDERENABLED", Nothing))

            Dim cella23 = New DataGridViewCheckBoxCell()
            SliderGrid.Rows(1).Cells(_valueColumnIndex) = cella23
            SliderGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False
            SliderGrid.Rows(1).Visible = True

            'riga 2
            SliderGrid.Rows(2).HeaderCell.Style.Font = BaseFont
            SliderGrid.Rows(2).DefaultCellStyle.Font = BaseFont
            SliderGrid.Rows(2).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_CUSTOMSLIDERMANUALDISABLING", Nothing))

            Dim cella = New DataGridViewCheckBoxCell()
            SliderGrid.Rows(2).Cells(_valueColumnIndex) = cella
            SliderGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False
            SliderGrid.Rows(2).Visible = True

            'riga 3
            SliderGrid.Rows(3).HeaderCell.Style.Font = BaseFont
            SliderGrid.Rows(3).DefaultCellStyle.Font = BaseFont
            SliderGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_CUSTOMSLIDERMAXSTEP", Nothing))
            SliderGrid.Rows(3).Cells(_valueColumnIndex).ReadOnly = False
            ' Row 3 is the only slider row that is created hidden and holds free text rather than
            ' a checkbox.
            SliderGrid.Rows(3).Visible = False

            'riga 4
            SliderGrid.Rows(4).HeaderCell.Style.Font = BaseFont
            SliderGrid.Rows(4).DefaultCellStyle.Font = BaseFont
            SliderGrid.Rows(4).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "LABEL_CUSTOMSLIDERCHANGESINSTANTLYAPPLIED", Nothing))

            Dim cellaDirectChanges = New DataGridViewCheckBoxCell()
            SliderGrid.Rows(4).Cells(_valueColumnIndex) = cellaDirectChanges
            SliderGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = False
            SliderGrid.Rows(4).Visible = True

            flag = num > -1
            If flag Then
                ' The slider page uses the same whole-grid gate as the other non-main pages. With
                ' Modifica_Abilitata False, or CondizioneRispettoADatabase 2 at LivelloPrivilegio
                ' 1, every slider checkbox is disabled.
                SliderGrid.Enabled = (DisplayState.FormStates(num).Modifica_Abilitata And ((Not DisplayWindowManager.CurrentWindow.CondizioneRispettoADatabase = 2) Or DisplayState.DisplayForms(num).LivelloPrivilegio > 1))
            End If
            s = "CustomSliderSettingsP"

            TempPage = New TabPage(s) With {
                .Name = s,
                .Text = Trim(MdiController.GetLocalizedText("frmProp", "TAB7", Nothing))
            }

            SottoPage = TempPage
            Prop.TabPages.Add(SottoPage)
            Prop.TabPages(s).Controls.Add(SliderGrid)
            ' This is the last page added, so when every flag is True it appears as the final tab.
            AddPropertyPageHandlers(SliderGrid)
        End If
    End Sub

End Class
End Namespace
