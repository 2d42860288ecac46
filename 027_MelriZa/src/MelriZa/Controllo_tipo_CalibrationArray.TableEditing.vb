' Implements the editing side of the calibration-array control: keyboard shortcuts mapped to
' toolbar and menu commands, a fixed-width text dump of the grid for printing, 2D chart margin
' layout, and Enter-key edits applied through the shared calibration editor. Key timing lives in
' tick fields (LastKeyTick, LastPlusPressTick, LastPlusActionTick and their Minus twins). The +/-
' keys set FirstOffset and EndIndex, which the edit methods later hand to InizializzaDati. Every
' edit follows one order: PrimaDiModificaSu_Grid_New, Grid_Key_Filter_Edit_Data_ready,
' CreaTabella0Based, InizializzaDati, Grid_key_filter, RecuperaDatiModificati,
' RiCreaTabellaValori, then DopoModificaSu_Grid_New. CreaTabella0Based and RiCreaTabellaValori are
' inverse copies between this control's values and the whole byte table.
Imports Nevron.Chart

Namespace MelriZa
Partial Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Indices count the header row and column as 0, so grid positions are shifted by one: (0,0) is
    ''' the top-left header, (0,c) is column header c-1, (r,0) is row header r-1, and any other pair
    ''' is a data cell. For example, (2,3) colours Rows(1).Cells(2). Each branch writes the style
    ''' only when the colour differs, so a repeated call with the same colour changes nothing.
    ''' </summary>
    Private Sub SetHeaderForeColor(ByVal Grid_New As Global.DevComponents.DotNetBar.Controls.DataGridViewX, ByVal row_index As Integer, ByVal col_index As Integer, ByVal fore_color As Color)

        Select Case row_index
            Case Is = 0

                Select Case col_index
                    Case Is = 0
                        If Grid_New.TopLeftHeaderCell.Style.ForeColor <> fore_color Then
                            Grid_New.TopLeftHeaderCell.Style.ForeColor = fore_color
                        End If

                    Case Else
                        If Grid_New.Columns.Item(col_index - 1).HeaderCell.Style.ForeColor <> fore_color Then
                            Grid_New.Columns.Item(col_index - 1).HeaderCell.Style.ForeColor = fore_color
                        End If

                End Select

            Case Else

                Select Case col_index
                    Case Is = 0
                        If Grid_New.Rows.Item(row_index - 1).HeaderCell.Style.ForeColor <> fore_color Then
                            Grid_New.Rows.Item(row_index - 1).HeaderCell.Style.ForeColor = fore_color
                        End If
                    Case Else
                        If Grid_New.Rows.Item(row_index - 1).Cells.Item(col_index - 1).Style.ForeColor <> fore_color Then
                            Grid_New.Rows.Item(row_index - 1).Cells.Item(col_index - 1).Style.ForeColor = fore_color
                        End If

                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Runs on the control's Load event. It creates a Graphics object over the control's window
    ''' handle, marks the animation active and starts a 500 ms timer. The Tick handler is attached
    ''' in the same handler; a Windows Forms timer raises Tick through the message loop, so no tick
    ''' can arrive before this method returns.
    ''' </summary>
    Private Sub OnAnimationStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AnimationGraphics = System.Drawing.Graphics.FromHwnd(Me.Handle)
        animation_is_active = True
        Me._refreshTimer.Interval = 500
        Me._refreshTimer.Enabled = True
        AddHandler Me._refreshTimer.Tick, AddressOf OnAnimationTick

    End Sub

    ''' <summary>
    ''' Forwards each tick to the display form that has the same index as this control. Nothing
    ''' happens when the list is Nothing, when the index is at or past its count, or when that entry
    ''' is Nothing.
    ''' </summary>
    Private Sub OnAnimationTick(ByVal sender As Object, ByVal e As System.EventArgs)

        If AppState.DisplayState.DisplayForms Is Nothing = False Then
            If Me.ArrayIndex < AppState.DisplayState.DisplayForms.Count() Then
                If AppState.DisplayState.DisplayForms(Me.ArrayIndex) Is Nothing = False Then
                    AppState.DisplayState.DisplayForms(Me.ArrayIndex).Remote_ANIMATION_routine(Me)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keys that toggle state (F12, Escape, OemBackslash, F6, F7) are swallowed when they arrive
    ''' within 200 ms of the last handled key. LastKeyTick is updated only at the end of the method,
    ''' so a held F12 takes effect at most about once per 200 ms. Suppressed presses and the early
    ''' Parola_Ok exit never refresh LastKeyTick.
    ''' </summary>
    Public Sub Form_Editor_KeyDown(ByRef e As System.Windows.Forms.KeyEventArgs, ByVal keycode As System.Windows.Forms.Keys, ByVal Shift As Integer)
        Dim acc_vel As Integer
        Dim NowTickCount As Long
        Dim VelocitaAccelerazione As Integer = 500  'ms

        NowTickCount = My.Computer.Clock.TickCount
        If NowTickCount - LastKeyTick < 200 Then
            Select Case keycode
                Case (System.Windows.Forms.Keys.F12), Keys.Escape, Keys.OemBackslash, Keys.F6, Keys.F7
                    e.SuppressKeyPress = True
                    Exit Sub
            End Select
        End If


        ' Escape raises KeyDownPre before the Parola_Ok gate below, so listeners get it even when
        ' editing is refused.
        Select Case keycode
            Case Is = Keys.Escape
                RaiseEvent KeyDownPre(Me, e)
        End Select

        ' Every shortcut past this point requires Parola_Ok on this control's form state.
        If AppState.DisplayState.FormStates(Me.ArrayIndex).Base.Parola_Ok = False Then Exit Sub

        ' Stepping with +/- is skipped while any of the three value text boxes has focus, so
        ' typing a sign into them does not move the values.
        If Me.Valore_input_diretto.Focused = False And Me.correzione_assoluta_valore.Focused = False And Me.correzione_percentuale_valore.Focused = False Then
            Select Case keycode
                Case Keys.Add, Keys.Oemplus
                    If GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON01")) Then
                        If Shift = 0 Then
                            ' A gap of more than 100 ms since the last + action counts as a new
                            ' press and restarts the hold timer. Auto-repeat events that arrive
                            ' closer together than that keep the original start time.
                            If NowTickCount - LastPlusActionTick > 100 Then
                                LastPlusPressTick = NowTickCount
                            End If

                            acc_vel = 1
                            ' The step doubles for every 500 ms the key is held: more than 500 ms
                            ' gives 2 and more than 3500 ms gives 128. For example, a hold of 1700
                            ' ms fails the 3500, 3000, 2500 and 2000 tests and passes 1500, so the
                            ' step is 8.
                            If NowTickCount - LastPlusPressTick > VelocitaAccelerazione * 7 Then
                                acc_vel = 128
                            Else
                                If NowTickCount - LastPlusPressTick > VelocitaAccelerazione * 6 Then
                                    acc_vel = 64
                                Else
                                    If NowTickCount - LastPlusPressTick > VelocitaAccelerazione * 5 Then
                                        acc_vel = 32
                                    Else
                                        If NowTickCount - LastPlusPressTick > VelocitaAccelerazione * 4 Then
                                            acc_vel = 16
                                        Else
                                            If NowTickCount - LastPlusPressTick > VelocitaAccelerazione * 3 Then
                                                acc_vel = 8
                                            Else
                                                If NowTickCount - LastPlusPressTick > VelocitaAccelerazione * 2 Then
                                                    acc_vel = 4
                                                Else
                                                    If NowTickCount - LastPlusPressTick > VelocitaAccelerazione * 1 Then
                                                        acc_vel = 2
                                                    Else
                                                        acc_vel = 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' With no Shift, FirstOffset is 0 and EndIndex holds the step size;
                            ' the edit call reads both. With Shift held, only FirstOffset changes
                            ' (to 12) and EndIndex keeps its previous value.
                            FirstOffset = 0
                            EndIndex = acc_vel
                            LastPlusActionTick = NowTickCount
                        Else
                            FirstOffset = 12
                        End If
                        Me.HandleToolbarCommand("BUTTON01")
                    End If
                ' Minus mirrors the plus branch but uses its own tick fields, so the two keys
                ' accelerate independently.
                Case Keys.Subtract, Keys.OemMinus
                    If GetToolbarItemVisibility(ToolStripVettore.Items("BUTTON02")) Then
                        If Shift = 0 Then
                            If NowTickCount - LastMinusActionTick > 100 Then
                                LastMinusPressTick = NowTickCount
                            End If

                            acc_vel = 1
                            If NowTickCount - LastMinusPressTick > VelocitaAccelerazione * 7 Then
                                acc_vel = 128
                            Else
                                If NowTickCount - LastMinusPressTick > VelocitaAccelerazione * 6 Then
                                    acc_vel = 64
                                Else
                                    If NowTickCount - LastMinusPressTick > VelocitaAccelerazione * 5 Then
                                        acc_vel = 32
                                    Else
                                        If NowTickCount - LastMinusPressTick > VelocitaAccelerazione * 4 Then
                                            acc_vel = 16
                                        Else
                                            If NowTickCount - LastMinusPressTick > VelocitaAccelerazione * 3 Then
                                                acc_vel = 8
                                            Else
                                                If NowTickCount - LastMinusPressTick > VelocitaAccelerazione * 2 Then
                                                    acc_vel = 4
                                                Else
                                                    If NowTickCount - LastMinusPressTick > VelocitaAccelerazione * 1 Then
                                                        acc_vel = 2
                                                    Else
                                                        acc_vel = 1
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            FirstOffset = 0
                            EndIndex = acc_vel
                            LastMinusActionTick = NowTickCount
                        Else
                            FirstOffset = 12
                        End If
                        Me.HandleToolbarCommand("BUTTON02")
                    End If
            End Select
        End If

        ' L is not blocked by the text-box focus check; it is gated only by Parola_Ok.
        Select Case keycode
            Case Is = Keys.L
                Me.HandleToolbarCommand("BUTTON303")
        End Select

        Select Case keycode
            ' Left has no action and only falls through to the LastKeyTick update.
            Case Keys.Left

            Case Keys.F6
                ' F6 and F7 depend on the menu item's Visible flag, F8 and F11 on the toolbar item
                ' being enabled, and F12 on the online toolbar item being visible.
                If Me.MenuStrip2d.Items(("BUTTON16")).Visible Then
                    Me.HandleMenuButtonCommand("BUTTON16")
                End If

            Case Keys.F7
                If Me.MenuStrip2d.Items(("BUTTON17")).Visible Then
                    Me.HandleMenuButtonCommand("BUTTON17")
                End If

            Case Keys.F8
                If GetToolbarItemEnable(ToolStripVettore.Items("BUTTON08")) Then
                    Me.HandleToolbarCommand("BUTTON08")
                End If


            Case Keys.F11
                If GetToolbarItemEnable(ToolStripVettore.Items("BUTTON09")) Then
                    Me.HandleToolbarCommand("BUTTON09")
                End If

            Case Is = Keys.F12
                If Me.ToolStripOnLine.Items(("BUTTON20")).Visible Then
                    Me.HandleToolbarCommand("BUTTON20")
                End If

            ' Backslash issues BUTTON18 without Shift and BUTTON19 with it, and only while the 2D
            ' view is visible.
            Case Is = Keys.OemBackslash
                If Shift = 0 Then
                    If Me.Is2dVisible() Then
                        Me.HandleMenuButtonCommand("BUTTON18")
                    End If
                Else
                    If Me.Is2dVisible() Then
                        Me.HandleMenuButtonCommand("BUTTON19")
                    End If
                End If

            Case Keys.C
                If My.Computer.Keyboard.CtrlKeyDown Then
                    If Me.IsGridVisible() Then
                        Me.CopyGridToClipboard()
                    End If
                End If


            ' Ctrl+V uses the same before/after calls as the Enter edits. The displayed array is
            ' refreshed from the pasted grid before DopoModificaSu_Grid_New runs.
            Case Keys.V
                If My.Computer.Keyboard.CtrlKeyDown Then
                    If Me.IsGridVisible() Then
                        Me.PrimaDiModificaSu_Grid_New()
                        Grid_Incolla_Codice(Me.Grid_New)
                        Me.Aggiorna_vettore_visualizzato_dopo_modifica_da_interfaccia()
                        Me.DopoModificaSu_Grid_New()
                    End If
                End If


        End Select
        ' Records the time of a key that reached the end of the method; the 200 ms check at the
        ' top compares against it.
        LastKeyTick = My.Computer.Clock.TickCount

    End Sub

    ''' <summary>
    ''' Appends lines to the caller's array: a blank line, the group title, the vettore2 text,
    ''' another blank line, then the grid as text. Row 0 and column 0 hold the header texts. The
    ''' data columns are split into blocks that fit 80 characters, and each block repeats the
    ''' row-label column.
    ''' </summary>
    Public Sub Ricava_vettore_stringolone_per_stampa_tabella(ByRef stringolone_per_stampa_tabella As String())
        Const MAXCLL As Integer = 80
        Const SEP As String = " "
        Dim Vettore2d(,) As String
        Dim l As Integer
        Dim L1 As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim arr1st_c As Integer
        Dim arr1nd_c As Integer
        Dim c_l_ant As Integer
        Dim avaiable_cll As Integer
        Dim max_c_pering As Integer
        Dim first_row As Boolean = True

        L1 = 15
        c_l_ant = 6
        ' UBound is taken on the incoming array, so the caller must pass an existing array; each
        ' ReDim Preserve adds one line at the end.
        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = " "
        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = GroupBoxPrincipaleArrayCalibrazione.Text
        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = vettore2.Text
        ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
        stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = " "

        Dim ContenutoArray1 As System.Data.DataRow
        ContenutoArray1 = AppState.DisplayState.FormStates(Me.ArrayIndex).CalibrationArrayElementValuesDataRow
        With ContenutoArray1

            ' Both bounds are inclusive, so the buffer has GridTotRows+1 by GridTotCols+1 entries,
            ' with header text at index 0.
            ReDim Vettore2d(AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotRows, AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotCols)
            For j = 0 To AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotRows
                For i = 0 To AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotCols
                    Vettore2d(j, i) = GetHeaderText(j, i)
                Next i
            Next j

            ' The width of the label column is the length of the top-left header text plus 4.
            l = Len(Vettore2d(0, 0)) + 4

            ' Opens an empty line that the row loop builds up by concatenation; a Nothing string
            ' concatenates as empty.
            ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
            avaiable_cll = MAXCLL - l
            ' Computes how many 6-character cells (plus a 1-character separator) fit beside the
            ' label column. CInt rounds, so the check below removes one column if rounding up
            ' would overflow. For example, l=12 gives 68/7≈9.71, which rounds to 10; 12+70=82 is
            ' more than 80, so 9 columns are used.
            max_c_pering = CInt(avaiable_cll / (c_l_ant + Len(SEP)))
            If l + max_c_pering * (c_l_ant + Len(SEP)) > MAXCLL Then
                max_c_pering = max_c_pering - 1
            End If

            ' Column 0 is printed separately as the row label, so each block starts at data column
            ' 1.
            arr1st_c = 1
            arr1nd_c = max_c_pering
            If arr1nd_c > AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotCols Then
                arr1nd_c = AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotCols
            End If

Ripeti_stampa_tabella:
            For j = 0 To AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotRows
                k = 0
                ' The row label gets a leading space and is padded or truncated to exactly l
                ' characters. Each cell is padded or cut to 6 characters, so longer values are
                ' truncated.
                stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) + Strings.Left(" " + Vettore2d(j, k) + Space(l), l)
                For i = arr1st_c To arr1nd_c

                    stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) = stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella)) + SEP + Strings.Left(Vettore2d(j, i) + Space(c_l_ant), c_l_ant)

                Next i
                ' Starts a new line for the next row. After the header row an extra element is
                ' added and left unwritten, which leaves a blank line between the header and the
                ' data.
                ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
                If j = 0 Then ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
            Next j
            ' The loop ends once a block has printed the last column. Otherwise the next block
            ' begins after this one; for example, 25 columns with 10 per block print as 1–10,
            ' 11–20 and 21–25, separated by the blank line added below.
            If arr1nd_c = AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotCols Then GoTo DoneStampaTabella
            arr1st_c = arr1nd_c + 1
            arr1nd_c = arr1st_c + max_c_pering - 1
            If arr1nd_c > AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotCols Then
                arr1nd_c = AppState.DisplayState.FormStates(Me.ArrayIndex).GridTotCols
            End If
            ReDim Preserve stringolone_per_stampa_tabella(UBound(stringolone_per_stampa_tabella) + 1)
            GoTo Ripeti_stampa_tabella
DoneStampaTabella:
        End With


    End Sub


    Private Sub OnCalibrationMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Ignores presses within 250 ms of the last accepted one. Masking the difference to 32
        ' bits keeps the elapsed time correct when TickCount wraps.
        If ((System.Environment.TickCount - LastMouseDownTick) And &HFFFFFFFFL) < 250 Then Exit Sub

        ' Only the right button raises the event, but any accepted press updates the timestamp
        ' below.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            RaiseEvent CalibrationArray_MouseDown_SWFMEA(sender, e)
        End If
        LastMouseDownTick = System.Environment.TickCount
    End Sub

    Private Sub OnCellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_New.CellContentClick

    End Sub

    ''' <summary>
    ''' Does nothing while the chart is being updated, while the 2D view is hidden, or when there is
    ''' no chart control. A zero-sized control is skipped so the percentages below never divide by
    ''' zero.
    ''' </summary>
    Public Sub AggiornaPorporzioniGrafico2d()
        If Me.IsUpdatingChart Then Exit Sub
        If Me.Is2dVisible() = False Then Exit Sub
        If StripGrafico Is Nothing Then Exit Sub

        Dim LeftOffset As Integer = 10
        Dim TopOffset As Integer = 10
        Dim RightOffset As Integer = 10
        Dim BottomOffset As Integer = 10
        Dim leftpercent As Single
        Dim toppercent As Single
        Dim rightpercent As Single
        Dim bottompercent As Single

        'Skip painting if the control has zero-dimensions
        If StripGrafico.Width > 0 And StripGrafico.Height > 0 Then
            Try
                'Request the chart object that we want to lay out
                Dim Chart As Nevron.Chart.NChart = StripGrafico.Charts(0)
                If Chart Is Nothing = False Then
                    'Calculate the needed relative chart panel margins in percents so that
                    'when the control is resized, the area margins will be automatically
                    'recalculated to correspond to the new control size
                    leftpercent = (CType(LeftOffset, Single) / CType(StripGrafico.Width, Single)) * 100.0F
                    toppercent = (CType(TopOffset, Single) / CType(StripGrafico.Height, Single)) * 100.0F
                    rightpercent = (CType(RightOffset, Single) / CType(StripGrafico.Width, Single)) * 100.0F
                    bottompercent = (CType(BottomOffset, Single) / CType(StripGrafico.Height, Single)) * 100.0F

                    ' BoundsMode is replaced only while it still has the enum's zero value.
                    ' Cartesian charts get a different value from other charts.
                    If Chart.BoundsMode = CType(0, Nevron.GraphicsCore.BoundsMode) Then
                        If Not TypeOf Chart Is Nevron.Chart.NCartesianChart Then
                            Chart.BoundsMode = CType(1, Nevron.GraphicsCore.BoundsMode)
                        Else
                            Chart.BoundsMode = CType(2, Nevron.GraphicsCore.BoundsMode)
                        End If
                    End If

                    Chart.DockMode = CType(1, Nevron.Chart.PanelDockMode)
                    Chart.Padding = New Nevron.GraphicsCore.NMarginsL(New Nevron.GraphicsCore.NLength(leftpercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New Nevron.GraphicsCore.NLength(toppercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New Nevron.GraphicsCore.NLength(rightpercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage), New Nevron.GraphicsCore.NLength(bottompercent, Nevron.GraphicsCore.NRelativeUnit.ParentPercentage))
                End If

            Catch ex As Exception
                ' Layout errors are logged and swallowed, so a failed layout leaves the chart as
                ' it was.
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub




    ''' <summary>
    ''' Builds the whole calibration table (NumByteCalibrazione bytes, with unwritten bytes left
    ''' zero) and places this control's values starting at the descriptor's start offset. Values
    ''' that would fall past the end are dropped: a start of 100, 8 values and a size of 104 copy
    ''' four bytes. A size of 0 produces an empty array.
    ''' </summary>
    Public Sub CreaTabella0Based(ByRef Tabella_array_0based() As Byte, ByVal NumByteCalibrazione As Long)
        Dim i As Integer
        Dim pos As Integer
        ReDim Tabella_array_0based(NumByteCalibrazione - 1)
        For i = 0 To UBound(Tabella_array_valori)
            pos = Me.Descriptor.byte_inizio.QByte + i
            If pos < NumByteCalibrazione Then
                Tabella_array_0based(pos) = Tabella_array_valori(i)
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Inverse of CreaTabella0Based: reads back from the same offset, with the table size taken
    ''' from the array length. Entries whose position lies past the end keep their current values.
    ''' </summary>
    Public Sub RiCreaTabellaValori(ByRef Tabella_array_0based() As Byte)
        Dim i As Integer
        Dim NumByteCalibrazione As Integer
        Dim pos As Integer
        NumByteCalibrazione = Tabella_array_0based.Length
        For i = 0 To UBound(Tabella_array_valori)
            pos = Me.Descriptor.byte_inizio.QByte + i
            If pos < NumByteCalibrazione Then
                Tabella_array_valori(i) = Tabella_array_0based(pos)
            End If
        Next i
    End Sub

    Private Sub OnGridKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Enter (character 13) in the grid applies the typed edit.
        If e.KeyChar = LandaVik.StringModule.ChrUNICODE(13) Then
            ApplyGridKeyEdit()
        End If
    End Sub

    ''' <summary>
    ''' Applies the grid edit through the shared calibration editor in mode 4. The
    ''' absolute-correction path uses mode 2 with the same call sequence.
    ''' </summary>
    Private Sub ApplyGridKeyEdit()
        Dim RowIdx As Integer = Me.ArrayIndex
        Dim RowI As Integer
        Dim ColJ As Integer
        Dim jscale_converter As New GallaNor.ScaleConverter
        Dim cvalue As Double
        Dim mvalue As Double
        Dim ptxt As String = ""
        Dim vtxt As String = ""
        Dim utxt As String = ""
        Dim aGridBPsIndexes As New System.Collections.Generic.List(Of GallaNor.EvneZa.GridBPsIndexes)
        Dim ptxtV As Double
        Dim vtxtV As String = ""
        Dim utxtV As String = ""
        Dim dresoluzione_variabile As Double
        Dim format_string As String = ""
        Dim BaseArr() As Double = New Double() {}
        Dim ptxt1 As String = ""
        Dim ptxt2 As String = ""
        Dim ptxt3 As String = ""
        Dim Base1Arr() As Double = New Double() {}

        ' Called before the readiness check, so it runs even when no edit follows.
        PrimaDiModificaSu_Grid_New()

        ' Fills the by-reference arguments (cell position, scale converter, values, texts,
        ' breakpoint indexes, format) that Grid_key_filter needs; the two -1 arguments leave the
        ' position to be worked out inside.
        If Grid_Key_Filter_Edit_Data_ready(RowIdx, -1, -1, RowI, ColJ, jscale_converter, cvalue, mvalue, ptxt, vtxt, utxt, aGridBPsIndexes, ptxtV, dresoluzione_variabile, vtxtV, utxtV, format_string, BaseArr, ptxt1, ptxt2, ptxt3, Base1Arr) Then
            ' The flag is raised for the length of the edit and cleared afterwards, but only
            ' inside this branch.
            AppState.DisplayState.FormStates(RowIdx).selchange_proibito = True
            Dim tabella_array_0based() As Byte = New Byte() {}
            CreaTabella0Based(tabella_array_0based, AppState.DisplayState.FormStates(Me.ArrayIndex).Base.num_bytes_tabella)
            Dim ModificaEffettuata() As GallaNor.EvneZa.ModifiedByteInfo = New GallaNor.EvneZa.ModifiedByteInfo() {}
            Dim error_flag As Boolean
            ' The current DataModified value is the starting point for the flag that the editor
            ' passes back.
            error_flag = Me.DataModified

            ' The editor receives the full byte table and the keyboard-set FirstOffset and
            ' EndIndex. It then works on this table rather than on this control's values.
            App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(RowIdx).Base, ModificaEffettuata, App.Devices.MdiController.ServerNodes(0).ECTCommObj, App.Devices.MdiController.DeviceXmlStore, Me, Me.Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex, Me.ArrayContent, tabella_array_0based, error_flag, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(RowIdx).Base.Devicename).LSBMSB, Me.FirstOffset, Me.EndIndex, Me.ColumnLimit(), Me.RowLimit(), Me.Descriptor.Bp2Count, Me.Descriptor.Bp1Count, Me.IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(Me.ArrayIndex).CalibrazionePassaggio)

            If App.Devices.MdiController.CalibrationEditor.Grid_key_filter(App.Devices.MdiController.ActiveChildForm, Me._allowEditing, 4, RowI, ColJ, jscale_converter, cvalue, mvalue, ptxt, vtxt, utxt, aGridBPsIndexes, ptxtV, dresoluzione_variabile, vtxtV, utxtV, format_string, BaseArr, ptxt1, ptxt2, ptxt3, Base1Arr, correzione_assoluta_valore, correzione_percentuale_valore, Me.Valore_input_diretto) Then
                ' On success the modified bytes come back into the table and are copied into this
                ' control's values at the same offset.
                App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(Me.ArrayContent, tabella_array_0based, error_flag, ModificaEffettuata)
                RiCreaTabellaValori(tabella_array_0based)
                Me.DataModified = error_flag
                DopoModificaSu_Grid_New()
            End If
            AppState.DisplayState.FormStates(RowIdx).selchange_proibito = False
        End If
    End Sub

    Private Sub OnAbsoluteKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If e.KeyChar = LandaVik.StringModule.ChrUNICODE(13) Then
            ApplyAbsoluteCorrection()
        End If
    End Sub
    ''' <summary>
    ''' Same sequence as ApplyGridKeyEdit in mode 2, with an early exit when IsAtOrigin is true. The
    ''' absolute box is reselected whenever it is visible, whether or not an edit happened.
    ''' </summary>
    Private Sub ApplyAbsoluteCorrection()
        Dim RowIdx As Integer = Me.ArrayIndex
        If IsAtOrigin() Then Exit Sub
        Dim RowI As Integer
        Dim ColJ As Integer
        Dim jscale_converter As New GallaNor.ScaleConverter
        Dim cvalue As Double
        Dim mvalue As Double
        Dim ptxt As String = ""
        Dim vtxt As String = ""
        Dim utxt As String = ""
        Dim aGridBPsIndexes As New System.Collections.Generic.List(Of GallaNor.EvneZa.GridBPsIndexes)
        Dim ptxtV As Double
        Dim vtxtV As String = ""
        Dim utxtV As String = ""
        Dim dresoluzione_variabile As Double
        Dim format_string As String = ""
        Dim BaseArr() As Double = New Double() {}
        Dim ptxt1 As String = ""
        Dim ptxt2 As String = ""
        Dim ptxt3 As String = ""
        Dim Base1Arr() As Double = New Double() {}

        PrimaDiModificaSu_Grid_New()

        If Grid_Key_Filter_Edit_Data_ready(RowIdx, -1, -1, RowI, ColJ, jscale_converter, cvalue, mvalue, ptxt, vtxt, utxt, aGridBPsIndexes, ptxtV, dresoluzione_variabile, vtxtV, utxtV, format_string, BaseArr, ptxt1, ptxt2, ptxt3, Base1Arr) Then
            AppState.DisplayState.FormStates(RowIdx).selchange_proibito = True
            Dim tabella_array_0based() As Byte = New Byte() {}
            CreaTabella0Based(tabella_array_0based, AppState.DisplayState.FormStates(Me.ArrayIndex).Base.num_bytes_tabella)
            Dim ModificaEffettuata() As GallaNor.EvneZa.ModifiedByteInfo = New GallaNor.EvneZa.ModifiedByteInfo() {}
            Dim error_flag As Boolean
            error_flag = Me.DataModified


            App.Devices.MdiController.CalibrationEditor.InizializzaDati(0, AppState.DisplayState.FormStates(RowIdx).Base, ModificaEffettuata, App.Devices.MdiController.ServerNodes(0).ECTCommObj, App.Devices.MdiController.DeviceXmlStore, Me, Me.Descriptor, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, AppState.DisplayState.LanguageIndex, Me.ArrayContent, tabella_array_0based, error_flag, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(AppState.DisplayState.FormStates(RowIdx).Base.Devicename).LSBMSB, Me.FirstOffset, Me.EndIndex, Me.ColumnLimit(), Me.RowLimit(), Me.Descriptor.Bp2Count, Me.Descriptor.Bp1Count, Me.IsReadOnly, AppState.DisplayState.SelectedCount, AppState.DisplayState.FormStates(Me.ArrayIndex).CalibrazionePassaggio)

            If App.Devices.MdiController.CalibrationEditor.Grid_key_filter(App.Devices.MdiController.ActiveChildForm, Me._allowEditing, 2, RowI, ColJ, jscale_converter, cvalue, mvalue, ptxt, vtxt, utxt, aGridBPsIndexes, ptxtV, dresoluzione_variabile, vtxtV, utxtV, format_string, BaseArr, ptxt1, ptxt2, ptxt3, Base1Arr, correzione_assoluta_valore, correzione_percentuale_valore, Me.Valore_input_diretto) Then
                App.Devices.MdiController.CalibrationEditor.RecuperaDatiModificati(Me.ArrayContent, tabella_array_0based, error_flag, ModificaEffettuata)
                RiCreaTabellaValori(tabella_array_0based)
                Me.DataModified = error_flag
                DopoModificaSu_Grid_New()
            End If
            AppState.DisplayState.FormStates(RowIdx).selchange_proibito = False
        End If
        If correzione_assoluta_valore.Visible Then
            ControlSelection.SelectionHelper.SafeSelectToolStripTextBox(correzione_assoluta_valore)

        End If

    End Sub

    Private Sub OnPercentageKeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If e.KeyChar = LandaVik.StringModule.ChrUNICODE(13) Then
            ' Enter in the percentage box runs EditArrayValues.
            EditArrayValues()
        End If
    End Sub
End Class
End Namespace
