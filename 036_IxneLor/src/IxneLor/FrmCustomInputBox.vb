' A modal input box that shows a multi-line prompt, optional notes and either a single-line,
' multiline or password text box. In binary mode it also shows an editable bit grid. CaricoValori
' builds the layout from frmCustomInputBox_var and sizes the form. It then sets the default text,
' and the resulting TextChanged event makes aggiornoLaGriglia fill the grid. Edits made in the
' grid are rebuilt into the text box by bitEditGrid_CellValueChanged, so the text and the grid
' stay in sync in both directions. The OK, Cancel, Enter and Escape paths write resultValue,
' cancel and the sort direction back into frmCustomInputBox_var before closing.
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Keyboard
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar.Rendering
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.Editors
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports LandaVik
Imports GallaNor
Namespace IxneLor
Public Class FrmCustomInputBox
    ''' <summary>
    ''' Sort direction of the Bit column, stored as the integer value of the SuperGrid SortDirection
    ''' enum. It is set from the caller's data, updated on sort changes, used when rows are rebuilt
    ''' and handed back on OK.
    ''' </summary>
    Dim currentHandlerSort As Integer = 0
    ''' <summary>
    ''' Index of the row whose Value cell was last selected, so that the selection can be restored
    ''' after the grid is rebuilt.
    ''' </summary>
    Dim currentHandlerActiveCellRow As Integer = 0
    ''' <summary>
    ''' Holds the row height (1.6 times the scaled font height). It is used for prompt rows, the
    ''' notes row and every bit grid row.
    ''' </summary>
    Dim currentHandlerActiveCellValue As Single
    ''' <summary>
    ''' Number of bits taken from the default value once separators are removed. While it is zero,
    ''' aggiornoLaGriglia never touches the grid.
    ''' </summary>
    Dim currentHandlerNumberOfBit As Integer
    ''' <summary>
    ''' -1 is the HWND_TOPMOST value that SetWindowPos uses to place the window above all
    ''' non-topmost windows.
    ''' </summary>
    Dim currentHandlerBitMask As IntPtr = New IntPtr(-1) ' Topmost
    ''' <summary>
    ''' -2 is the HWND_NOTOPMOST value in the SetWindowPos convention.
    ''' </summary>
    Dim currentHandlerBitNoMask As IntPtr = New IntPtr(-2)
    ''' <summary>
    ''' Read-only notes box owned by this form. It is put into the prompt layout only when notes are
    ''' present and binary mode is off.
    ''' </summary>
    Private currentHandlerNotes As New RichTextBox
    Private ReadOnly currentHandlerBitEditForm As Byte() = New Byte(100) {}
    ''' <summary>
    ''' Carries the inputs read by CaricoValori (prompt, title, default value and length, notes,
    ''' mode flags, sort direction) and receives resultValue, cancel and binaryModeSortDirection
    ''' when the form closes.
    ''' </summary>
    Public frmCustomInputBox_var As New FrmCustomInputBox_var_type
    ''' <summary>
    ''' Win32 call that returns the DPI of a monitor. It returns 0 (S_OK) on success and is absent
    ''' on systems without Shcore.dll.
    ''' </summary>
    <DllImport("Shcore.dll")>
    Private Shared Function GetDpiForMonitor(ByVal p0 As IntPtr, ByVal p1 As Integer, ByRef p2 As UInteger, ByRef p3 As UInteger) As Integer

    End Function

    ''' <summary>
    ''' The second argument picks which monitor to return when the window is not clearly on one.
    ''' </summary>
    <DllImport("user32.dll")>
    Private Shared Function MonitorFromWindow(ByVal p0 As IntPtr, ByVal p1 As UInteger) As IntPtr

    End Function

    ''' <summary>
    ''' Win32 call used here only to change the z-order.
    ''' </summary>
    Public Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Boolean

    ''' <summary>
    ''' Returns the scaling of the form's monitor as a percentage of 96 DPI. For example, 144 DPI
    ''' gives 144 / 96 * 100 = 150, and 120 DPI gives 125.
    ''' </summary>
    Public Function GetCurrentMonitorScalingPercentage() As Integer
        ' Get the Monitor the Form is currently located on
        Dim monitor As IntPtr = MonitorFromWindow(Handle, 2)

        ' Both values start at 96 so that they hold a sane value even if the call fails without
        ' writing to them.
        Dim dpiX = 96UI, dpiY = 96UI
        Try
            ' Type 0 asks for the effective DPI. Any non-zero result falls through to the Graphics
            ' fallback.
            If GetDpiForMonitor(monitor, 0, dpiX, dpiY) = 0 Then
                Return dpiX / 96.0 * 100
            End If
        Catch
        End Try

        ' Fallback in case the dll import fails
        Using g As Graphics = Graphics.FromHwnd(Handle)
            ' Used when Shcore.dll or its entry point cannot be loaded, which the empty Catch
            ' absorbs. It uses the DPI of the form's device context instead.
            Return g.DpiX / 96.0 * 100
        End Using
    End Function
    Public Sub MakeTopMost()
        ' Flags 2 Or 1 are SWP_NOMOVE and SWP_NOSIZE, so the zero position and size are ignored
        ' and only the z-order changes.
        SetWindowPos(Me.Handle, currentHandlerBitMask, 0, 0, 0, 0, 2 Or 1)
    End Sub

    ''' <summary>
    ''' Makes the box topmost as soon as it loads, so it is not hidden behind other windows.
    ''' </summary>
    Private Sub FrmCustomInputBox_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
        'Default message box show to the TOP
        '###################################
        MakeTopMost()

    End Sub

    ''' <summary>
    ''' Escape cancels: it flags cancel and returns the default value unchanged, like the Cancel
    ''' button.
    ''' </summary>
    Private Sub FrmCustomInputBox_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        If KeyCode = System.Windows.Forms.Keys.Escape Then
            frmCustomInputBox_var.cancel = True
            frmCustomInputBox_var.resultValue = frmCustomInputBox_var.defaultValue
            Me.Close()
        End If
    End Sub
    Private Sub FrmCustomInputBox_FormClosing(ByVal eventSender As Object, ByVal eventArgs As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As CloseReason = eventArgs.CloseReason
        eventArgs.Cancel = Cancel
    End Sub
    ''' <summary>
    ''' Must be called after frmCustomInputBox_var is filled and before the form is shown. It
    ''' translates captions, adds one label row per prompt line, adds the notes or bit grid area,
    ''' and computes the form height from the MainLayout rows. It ends by loading the default text,
    ''' which in binary mode also fills the grid. screenBasedMultiplier is passed through to the
    ''' translation only.
    ''' </summary>
    Public Sub CaricoValori(applicationmenu As DataSet, Linguasel As String, ByVal screenBasedMultiplier As Single)
        Dim contatore, i, n, risoluzioneVerticale, maxAltezza As Integer
        Dim v As FrmCustomInputBox_var_type
        Dim riga As String
        Dim temp As String()
        Dim lblp As Label
        Dim tlp As TableLayoutPanel
        Dim rime As Boolean
        Dim recalculateHeight!
        Dim messageRowTotalHeight!
        Dim labelHeight! 'Line printed message default height

        'Translate the form
        If applicationmenu IsNot Nothing Then
            ' Translation is skipped when no menu data set is given. The grid header lookups below
            ' still run with the same arguments.
            Call Carico_lingua_form(applicationmenu, Linguasel, Me, Me.Name, False, screenBasedMultiplier)
        End If

        'Translate the bit edit grid header
        bitEditGrid.PrimaryGrid.Columns("Description").HeaderText = VoceDiDatabaseMenu(applicationmenu, "frmCustomInputBox", "BITDESCRIPTION", Linguasel, Nothing)
        bitEditGrid.PrimaryGrid.Columns("Bit").HeaderText = VoceDiDatabaseMenu(applicationmenu, "frmCustomInputBox", "BITINDEX", Linguasel, Nothing)
        bitEditGrid.PrimaryGrid.Columns("Value").HeaderText = VoceDiDatabaseMenu(applicationmenu, "frmCustomInputBox", "BITVALUE", Linguasel, Nothing)

        ' Single-column sorting on Bit lets the user flip the order between highest bit first and
        ' lowest bit first.
        bitEditGrid.PrimaryGrid.Columns("Bit").ColumnSortMode = ColumnSortMode.Single

        v = frmCustomInputBox_var

        ' MainLayout row 2 holds the bit grid. A height of zero hides it outside binary mode.
        If Not v.binaryMode Then
            Me.MainLayout.RowStyles(2).Height = 0
        End If
        ' Each line of the prompt becomes its own label and layout row.
        temp = Split(v.promptMessage, vbCrLf)
        Dim miarischio = temp.ToList

        'Get row height default
        labelHeight = Font.Height * (GetCurrentMonitorScalingPercentage() / 100)
        ' Example: a 15-pixel font at 125% scaling gives labelHeight 18.75 and a row height of 30.
        currentHandlerActiveCellValue = labelHeight * 1.6

        For contatore = 0 To miarischio.Count - 1
            riga = miarischio.Item(contatore)
            ' The layout grows by one absolute row whenever the line index runs past the rows it
            ' already has.
            If PromptLayout.RowCount < contatore + 1 Then
                'The row in which insert labels doesn't exist. I've to create it
                tlp = PromptLayout
                tlp.RowCount += 1
                'I've to add a row
                PromptLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute))
            Else
                ' Height goes to the last row style, which is the row just added when the layout
                ' had to grow.
                PromptLayout.RowStyles.Item(PromptLayout.RowCount - 1).SizeType = SizeType.Absolute
            End If
            'Is it a blank row so smaller?
            If riga.Trim = "" Then
                ' Blank prompt lines get a third of the height. With a 30-pixel row, "A", "", "B"
                ' gives 30 + 10 + 30 = 70.
                recalculateHeight = currentHandlerActiveCellValue / 3
            Else
                recalculateHeight = currentHandlerActiveCellValue
            End If
            'I set the row style that is the same for all rows of the inner tablelayoutform
            PromptLayout.RowStyles.Item(PromptLayout.RowCount - 1).Height = recalculateHeight
            ' The running total later becomes the height of MainLayout row 0, so the prompt area
            ' fits its lines exactly.
            messageRowTotalHeight = messageRowTotalHeight + recalculateHeight
            lblp = New Label() 'create the label
            lblp.Location = New System.Drawing.Point(0, 0)
            lblp.Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
            lblp.Font = CType(Me.Font.Clone, System.Drawing.Font)
            lblp.Name = "lbl" + contatore.ToString
            lblp.TextAlign = System.Drawing.ContentAlignment.TopLeft
            lblp.Text = riga
            lblp.Dock = System.Windows.Forms.DockStyle.Fill
            lblp.AutoSize = True
            PromptLayout.Controls.Add(lblp, 0, contatore)
        Next contatore
        ' One more row is always appended after the prompt lines. It stays at single-row height
        ' unless notes fill it, and only in the notes case is its height added to the total.
        tlp = PromptLayout
        tlp.RowCount += 1
        'Add a row for the multiline full format sample
        PromptLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute))
        'I set the row style that is the same for all rows of the inner tablelayoutform
        PromptLayout.RowStyles.Item(PromptLayout.RowCount - 1).Height = currentHandlerActiveCellValue
        'Now if the notes are different from void i managed it
        'Is the Notes different from void?
        If v.notes.Trim <> "" And Not v.binaryMode Then
            '#################Notes management
            PromptLayout.RowStyles.Item(PromptLayout.RowCount - 1).Height = currentHandlerActiveCellValue * 3
            ' Notes take three row heights. With a 30-pixel row, the prompt area grows by 90.
            messageRowTotalHeight = messageRowTotalHeight + (currentHandlerActiveCellValue * 3)
            With currentHandlerNotes
                .Location = New System.Drawing.Point(0, 0)
                .Margin = New System.Windows.Forms.Padding(0, 0, 0, 0)
                .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
                .Font = CType(Me.Font.Clone, System.Drawing.Font)
                .ReadOnly = True
                .Multiline = True
                .ScrollBars = RichTextBoxScrollBars.Vertical
                .Name = "txt" + (PromptLayout.RowCount - 1).ToString
                .Text = frmCustomInputBox_var.notes
                .Dock = System.Windows.Forms.DockStyle.Fill
                .AutoSize = True
                PromptLayout.Controls.Add(currentHandlerNotes, 0, PromptLayout.RowCount - 1)
            End With
            '#################End Notes management

        End If
        '###############Special Handler Bit Edit Enable before resize
        If v.binaryMode Then
            ' Dots and the trailing "b" are separators. For example, "0110.1111b" becomes
            ' "01101111", which gives 8 bits.
            Dim binValue As String = v.defaultValue.Replace(".", "").Replace("b", "")
            currentHandlerNumberOfBit = binValue.Length
            Dim NumRighe As Integer
            ' The grid area is sized for at most 16 rows. Longer values keep the height for 16
            ' rows.
            NumRighe = NumRigheBit(currentHandlerNumberOfBit, 16)
            ' The extra row leaves room for the header. Example: a default row height of 20 and 8
            ' bits give 25 * 9 + 10 = 235.
            MainLayout.RowStyles.Item(2).Height = (bitEditGrid.PrimaryGrid.DefaultRowHeight + 5) * (NumRighe + 1) + 10
            ' This and the bit count must be set before Testo.Text is assigned below, because that
            ' assignment builds the grid from them.
            currentHandlerSort = frmCustomInputBox_var.binaryModeSortDirection
            ' Only binary mode lets the user resize the form, so a long grid can be enlarged.
            Me.FormBorderStyle = FormBorderStyle.Sizable
            Me.myStatusStrip.SizingGrip = True
        Else
            Me.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.myStatusStrip.SizingGrip = False
        End If


        '##############Edit END
        '#########################################
        'Reset the prompt's height and adjust the message label's height
        Dim stef = MainLayout.RowStyles.Item(0).Height
        ' Replaces the designer height of the prompt row with the measured total of the label and
        ' notes rows.
        MainLayout.RowStyles.Item(0).Height = messageRowTotalHeight

        'Calculate the form height
        Dim frmHeight As Integer = SystemInformation.ToolWindowCaptionHeight + CInt(MainLayout.RowStyles.Item(0).Height +
                        MainLayout.RowStyles.Item(1).Height + MainLayout.RowStyles.Item(2).Height +
                        MainLayout.RowStyles.Item(3).Height + MainLayout.RowStyles.Item(4).Height) + 24

        ' The computed height is capped to the working area of the screen that holds the form, so
        ' the form never extends past it.
        risoluzioneVerticale = System.Windows.Forms.Screen.FromHandle(Me.Handle).WorkingArea.Height
        If frmHeight > risoluzioneVerticale Then
            frmHeight = risoluzioneVerticale
        End If
        Me.Height = frmHeight
        ' The current size becomes the minimum, so the user cannot shrink the form below the
        ' computed layout.
        Me.MinimumSize = New System.Drawing.Size(Me.Width, Me.Height)
        Me.Text = Trim(v.title)

        ' Multiline mode shows the second splitter panel and gives it 70 extra pixels, both on the
        ' form and on MainLayout row 1.
        If v.multiline Then
            'set display
            TextSplitter.Panel2Collapsed = False
            TextSplitter.Panel1Collapsed = True

            'adjust the height of the form
            Me.Height = Me.Height + 70

            'adjust the height of the control layout
            Dim message As RowStyle = Me.MainLayout.RowStyles(1)
            message.Height = message.Height + 70


            ' The default is cut to defaultLength characters and fully selected, so typing
            ' replaces it.
            TestoMultiline.Text = Strings.Left(v.defaultValue, v.defaultLength)
            TestoMultiline.SelectionStart = 0
            TestoMultiline.SelectionLength = v.defaultLength
            TestoMultiline.Select()
        Else
            TextSplitter.Panel1Collapsed = False
            TextSplitter.Panel2Collapsed = True

            ' Assigning Text raises Testo.TextChanged. In binary mode this is what first fills the
            ' bit grid.
            Testo.Text = Strings.Left(v.defaultValue, v.defaultLength)
            Testo.SelectionStart = 0
            Testo.SelectionLength = v.defaultLength
            If v.passwordMode Then
                ' Character 42 is an asterisk, shown in place of each typed character.
                Testo.PasswordChar = Chr(42)
            End If
            Testo.Select()
        End If
        v = Nothing
    End Sub
    ''' <summary>
    ''' Keeps the bit grid in line with the text. It strips separators and hides the grid when the
    ''' first currentHandlerNumberOfBit characters are missing or not all 0 or 1. It rebuilds every
    ''' row only when a bit actually differs, so a text update that came from the grid itself does
    ''' not rebuild it again.
    ''' </summary>
    Private Sub aggiornoLaGriglia(value As String)
        ' Does nothing outside binary mode or before CaricoValori has counted the bits.
        If frmCustomInputBox_var.binaryMode = True And currentHandlerNumberOfBit <> 0 Then
            value = value.Replace(".", "").Replace("b", "")

            ' Characters beyond the bit count are ignored. Only a value that is too short or holds
            ' non-binary digits hides the grid.
            If value.Length < currentHandlerNumberOfBit Then
                bitEditGrid.Visible = False
                Exit Sub
            End If
            For contatore1 As Integer = 0 To currentHandlerNumberOfBit - 1 'cr3218
                If value.Substring(contatore1, 1) <> "1" And value.Substring(contatore1, 1) <> "0" Then
                    bitEditGrid.Visible = False
                    Exit Sub
                End If
            Next contatore1
            ' With no rows yet, the comparison is skipped and the grid is always built.
            If bitEditGrid.PrimaryGrid.Rows.Count > 0 Then 'Exit only if there are rows else you'll not settle them
                Dim found As Boolean = False
                For contatore As Integer = 0 To currentHandlerNumberOfBit - 1

                    Dim bitValue As String = value.Substring(contatore, 1)
                    ' The text is read highest bit first. With 4 bits, character 0 is bit 3 and
                    ' character 3 is bit 0.
                    Dim selBitNumber As Integer = currentHandlerNumberOfBit - 1 - contatore
                    For i As Integer = 0 To bitEditGrid.PrimaryGrid.Rows.Count - 1
                        If selBitNumber = CInt(CType(bitEditGrid.PrimaryGrid.Rows(i), GridRow).Cells("Bit").Value) Then
                            If CStr(CType(bitEditGrid.PrimaryGrid.Rows(i), GridRow).Cells("Value").Value) = bitValue Then
                                Exit For
                            Else
                                found = True
                                Exit For
                            End If

                        End If
                    Next
                    If found Then
                        Exit For
                    End If
                Next contatore
                ' No bit differs from the grid, so the rows and the current selection are left as
                ' they are.
                If found = False Then
                    Exit Sub
                End If

            End If
            '###########################This part is to make fast the grid refresh
            RemoveHandler bitEditGrid.SelectionChanged, AddressOf bitEditGrid_SelectionChanged

            ' Bit descriptions come one per line from the notes, and only when the notes contain a
            ' line break. Resizing pads missing lines with Nothing or cuts extra ones to match the
            ' bit count.
            Dim descr() As String = New String() {} 'cr28816
            If frmCustomInputBox_var.notes.Contains(System.Environment.NewLine) Then
                descr = Split(frmCustomInputBox_var.notes, System.Environment.NewLine)
            End If
            'The description number should be equal to the value
            System.Array.Resize(descr, currentHandlerNumberOfBit)
            ' A description column is shown only when at least one padded entry is non-empty.
            ' Otherwise Bit and Value split the width equally.
            Dim descriptionAvailable As Boolean = descr.Any(Function(desc) desc <> "")
            'The cell number should be 0-1
            CType(bitEditGrid.PrimaryGrid.Columns("Value").EditControl, System.Windows.Forms.NumericUpDown).Minimum = Decimal.Zero
            CType(bitEditGrid.PrimaryGrid.Columns("Value").EditControl, System.Windows.Forms.NumericUpDown).Maximum = Decimal.One
            CType(bitEditGrid.PrimaryGrid.Columns("Value").EditControl, System.Windows.Forms.NumericUpDown).DecimalPlaces = 0

            If descriptionAvailable Then
                'Reset the column width
                bitEditGrid.PrimaryGrid.Columns("Description").Visible = True
                bitEditGrid.PrimaryGrid.Columns("Bit").AutoSizeMode = ColumnAutoSizeMode.ColumnHeader
                bitEditGrid.PrimaryGrid.Columns("Value").AutoSizeMode = ColumnAutoSizeMode.ColumnHeader
            Else
                bitEditGrid.PrimaryGrid.Columns("Description").Visible = False
                bitEditGrid.PrimaryGrid.Columns("Bit").AutoSizeMode = ColumnAutoSizeMode.Fill
                bitEditGrid.PrimaryGrid.Columns("Bit").FillWeight = 50
                bitEditGrid.PrimaryGrid.Columns("Value").AutoSizeMode = ColumnAutoSizeMode.Fill
                bitEditGrid.PrimaryGrid.Columns("Value").FillWeight = 50
            End If
            bitEditGrid.PrimaryGrid.Rows.Clear()
            ' Descending puts the highest bit in the first row. For "1010", descending gives bits
            ' 3, 2, 1, 0 with values 1, 0, 1, 0, and the other order gives bits 0, 1, 2, 3 with
            ' values 0, 1, 0, 1.
            If currentHandlerSort = DevComponents.DotNetBar.SuperGrid.SortDirection.Descending Then
                For contatore1 As Integer = 0 To currentHandlerNumberOfBit - 1
                    Dim nwr As GridRow = bitEditGrid.PrimaryGrid.NewRow
                    nwr.Cells("Description").Value = descr(currentHandlerNumberOfBit - 1 - contatore1)
                    nwr.Cells("Bit").Value = currentHandlerNumberOfBit - 1 - contatore1
                    nwr.Cells("Value").Value = value.Substring(contatore1, 1)
                    nwr.RowHeight = currentHandlerActiveCellValue
                    bitEditGrid.PrimaryGrid.Rows.Add(nwr)
                Next contatore1
            Else
                For contatore1 As Integer = 0 To currentHandlerNumberOfBit - 1
                    Dim nwr As GridRow = bitEditGrid.PrimaryGrid.NewRow
                    nwr.Cells("Description").Value = descr(contatore1)
                    nwr.Cells("Bit").Value = contatore1
                    nwr.Cells("Value").Value = value.Substring(currentHandlerNumberOfBit - 1 - contatore1, 1)
                    nwr.RowHeight = currentHandlerActiveCellValue
                    bitEditGrid.PrimaryGrid.Rows.Add(nwr)
                Next contatore1
            End If
            bitEditGrid.PrimaryGrid.Columns("Bit").SortDirection = currentHandlerSort
            bitEditGrid.Visible = True
            'Set the active cell to the first in the grid
            If currentHandlerActiveCellRow < bitEditGrid.PrimaryGrid.Rows.Count Then
                ' The saved row is reselected so the user's place is kept after a rebuild. Any
                ' failure leaves the grid without a selection instead of throwing.
                Try
                    bitEditGrid.PrimaryGrid.SetActiveCell(CType(bitEditGrid.PrimaryGrid.Rows(currentHandlerActiveCellRow), GridRow).Cells("Value"))
                    bitEditGrid.PrimaryGrid.ClearSelectedCells()
                    bitEditGrid.PrimaryGrid.Select(CType(bitEditGrid.PrimaryGrid.Rows(currentHandlerActiveCellRow), GridRow).Cells("Value"))
                Catch ex As Exception

                End Try

            End If
            '###########################This part is to make fast the grid refresh
            AddHandler bitEditGrid.SelectionChanged, AddressOf bitEditGrid_SelectionChanged
        End If

    End Sub

    ''' <summary>
    ''' Enter accepts the single-line text and closes the form. Every key is passed through the
    ''' StringModule conversion, and a result of 0 suppresses the key.
    ''' </summary>
    Private Sub Testo_KeyPress(ByVal eventSender As Object, ByVal eventArgs As KeyPressEventArgs) Handles Testo.KeyPress
        Dim KeyAscii As Integer = StringModule.ASCUnicode(CStr(eventArgs.KeyChar))

        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            frmCustomInputBox_var.resultValue = Me.Testo.Text
            Me.Close()
        End If
        eventArgs.KeyChar = StringModule.ChrUNICODE(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Every text change, typed or set by the grid, reaches the bit grid update.
    ''' </summary>
    Private Sub Testo_TextChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Testo.TextChanged
        aggiornoLaGriglia(Me.Testo.Text)
    End Sub

    ''' <summary>
    ''' OK takes the text from whichever box the mode shows and also returns the current bit sort
    ''' order to the caller.
    ''' </summary>
    Private Sub _comandi_0_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles _comandi_0.Click
        If frmCustomInputBox_var.multiline Then
            frmCustomInputBox_var.resultValue = TestoMultiline.Text
        Else
            frmCustomInputBox_var.resultValue = Testo.Text
        End If
        frmCustomInputBox_var.binaryModeSortDirection = currentHandlerSort
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel flags cancel and returns the default value as the result.
    ''' </summary>
    Private Sub _comandi_1_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles _comandi_1.Click
        frmCustomInputBox_var.cancel = True
        frmCustomInputBox_var.resultValue = frmCustomInputBox_var.defaultValue
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every paint of the main layout. It reapplies the notes box margin (15 pixels on the
    ''' right) and fill docking whenever notes are set.
    ''' </summary>
    Private Sub MainLayout_Paint(ByVal eventSender As Object, ByVal eventArgs As PaintEventArgs) Handles MainLayout.Paint
        If frmCustomInputBox_var.notes <> "" Then
            currentHandlerNotes.Margin = New System.Windows.Forms.Padding(3, 3, 15, 3)
            currentHandlerNotes.Dock = DockStyle.Fill
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the text from the grid highest bit first, putting a dot after every four bits and a
    ''' final "b". Example: 8 rows reading 0,1,1,0,1,1,1,1 give "0110.1111." and then "0110.1111b".
    ''' The resulting TextChanged runs aggiornoLaGriglia, which finds no difference and leaves the
    ''' grid as it is.
    ''' </summary>
    Private Sub bitEditGrid_CellValueChanged(sender As Object, e As GridCellValueChangedEventArgs) Handles bitEditGrid.CellValueChanged
        Dim currentVal As Integer = bitEditGrid.PrimaryGrid.Rows.Count / 8
        Dim display As String = ""


        ' The text is always rebuilt highest bit first. With Descending the rows are read
        ' top down; with None or Ascending they are read bottom up.
        Select Case bitEditGrid.PrimaryGrid.Columns("Bit").SortDirection
            Case DevComponents.DotNetBar.SuperGrid.SortDirection.Descending
                Dim bit As Integer = 0
                For i As Integer = 0 To bitEditGrid.PrimaryGrid.Rows.Count - 1
                    display += CStr(CType(bitEditGrid.PrimaryGrid.Rows(i), GridRow).Cells("Value").Value)
                    bit = bit + 1 'Need because there are sort involved
                    If bit Mod 4 = 0 Then
                        display += "."
                    End If
                Next
            Case Else
                Dim bit As Integer = 0
                For i As Integer = bitEditGrid.PrimaryGrid.Rows.Count - 1 To 0 Step -1
                    display += CStr(CType(bitEditGrid.PrimaryGrid.Rows(i), GridRow).Cells("Value").Value)
                    bit = bit + 1 'Need because there are sort involved
                    If bit Mod 4 = 0 Then
                        display += "."
                    End If
                Next

        End Select

        'Line into bits, display them with full stop after 4
        'produce final string with 'b' after value
        display = display.Trim("."c) + "b" 'e.g. -"0110.1111.1111.0111" -> "0110.1111.1111.0111b"

        'Set value into text box
        Testo.Text = display
    End Sub
    ''' <summary>
    ''' Attached only through AddHandler in aggiornoLaGriglia, and detached while rows are rebuilt.
    ''' It remembers the row of a selected Value cell, and falls back to 0 if the row index cannot
    ''' be read.
    ''' </summary>
    Private Sub bitEditGrid_SelectionChanged(sender As Object, e As GridEventArgs)
        Dim activeCurrentCell As GridCell
        '#############################################

        If bitEditGrid.PrimaryGrid.SelectedCellCount > 0 Then
            activeCurrentCell = bitEditGrid.PrimaryGrid.GetSelectedCells.Item(0)
            If activeCurrentCell.GridColumn.Name = "Value" Then
                Try
                    currentHandlerActiveCellRow = activeCurrentCell.RowIndex
                Catch
                    currentHandlerActiveCellRow = 0
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps the chosen order, so later rebuilds and the OK result use the direction the user
    ''' picked.
    ''' </summary>
    Private Sub bitEditGrid_SortChanged(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridEventArgs) Handles bitEditGrid.SortChanged
        currentHandlerSort = CType(bitEditGrid.PrimaryGrid.Columns("Bit").SortDirection, Integer)

    End Sub
    ''' <summary>
    ''' Calculate the number of rows of bit edit grid
    ''' </summary>
    ''' <param name="bitLen"></param>
    ''' <param name="grDivisor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NumRigheBit(bitLen As Integer, grDivisor As Integer) As Integer
        ' Returns the smaller of the two values, capping the grid rows. With a divisor of 16, 8
        ' bits gives 8 rows and 32 bits gives 16.
        If bitLen < grDivisor Then
            Return bitLen
        Else
            Return grDivisor
        End If
    End Function
End Class
End Namespace
