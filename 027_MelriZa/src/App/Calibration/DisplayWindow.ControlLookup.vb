' Lays out and refreshes the display controls of a calibration window, each stored in
' ControlsByKey under its CtrlWinClass's MyKeyInCollection. PlaceControl is the entry point: it
' computes a position, stacked by write order in the programming window and snapped to a grid
' elsewhere, applies it, and dispatches by control type to the configure routines. The lookup
' helpers cast ControlsByKey entries to the concrete control types. RefreshMemoryDump turns a
' control's interpreted hex string into a grid of hex groups and ASCII text and resizes the
' control to fit. The potentiometer routines size a potentiometer's layout from measured text and
' its orientation, and show or hide its side grid, mostly branching on whether GetChildKind() is
' the programming window.
Imports VallaLin
Imports MelriZa
Imports AppState
Imports App.Devices
Imports Access
Imports DeviceLink
Imports ControlConfiguration

Namespace App.Calibration

    Partial Friend Class DisplayWindow

        ''' <summary>
        ''' Fills the memory-dump grid for MyCtl and resizes it. Rows always hold 16 bytes, and the
        ''' hex column is split into groups of AddressSize bytes. When FaseStati_e_Allarmi is True
        ''' and the size changed while the control is selected, the selection is rebuilt against the
        ''' new bounds.
        ''' </summary>
        Overloads Sub RefreshMemoryDump(ByVal MyCtl As CtrlWinClass, ByVal FaseStati_e_Allarmi As Boolean)
            Dim riga(,) As String
            Dim k As Integer
            Dim j As Integer
            Dim n_righe As Integer
            Dim Height As Integer
            Dim NewWidth As Integer
            Dim Word As Integer
            Dim i_soffset As Integer
            Dim TW2 As Integer

            Dim NewTitle As String
            Dim NuoveRighe As Boolean = True
            Dim BackUp_OK As Boolean
            Dim Address_Gridrow_header As String
            Dim byteCount As Short
            Dim offset As String
            Dim History_OR As String
            Dim NewOffset As Short
            Dim byteoffset As Short
            Dim MyButton As Controllo_tipo_memorydump
            Dim MyGridFont As Font
            Dim MyScreenFont As Font
            Dim BytePerGruppo As Short
            Dim AddressSize As Short
            byteCount = 16  'I dump grafici iniziano da sempre con 16 byte per riga, indipendentemente da come è stato scelto il "numinbytesperrow***

            ' AddressSize is the group width in bytes, 2 raised to the control's exponent. Only 1,
            ' 2, 4, 8 or 16 divide a 16-byte row evenly, so any other result (an exponent of 5
            ' giving 32, for example) falls back to a single group of 16.
            AddressSize = CShort(2 ^ MyCtl.EsponenteBase2NByteMemDumpRiga)
            Select Case AddressSize
                Case 1, 2, 4, 8, 16
                Case Else
                    AddressSize = 16
            End Select

            ' Row count is the byte size divided by 16, rounded up. For 40 bytes, 40 \ 16 = 2, and
            ' since 2 * 16 = 32 < 40 a third row is added.
            n_righe = (MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) \ byteCount)
            If (n_righe * byteCount) < (MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)) Then n_righe += 1
            ' riga is used from index 1 to n_righe. Slot 0 of each row holds the grouped hex text
            ' and slot 1 holds the ASCII text.
            ReDim riga(3, n_righe)
            ' Word is the number of hex characters per row, two per byte, so 32.
            Word = byteCount * 2

            ' When the value cannot be shown (no link to the first server node, no authorization,
            ' a non-positive size or an unreadable variable), the dump shows size * 2 '#'
            ' characters. The padding and trimming that follow keep the text at exactly that
            ' length.
            If Not MyCtl.CanCommunicate(MdiController.ServerNodes(0)) Or Not MyCtl.Autorizzato Or MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) <= 0 Or MyCtl.VarAddressAndSize.VarSource.Illeggibile Then
                NewTitle = New String("#"c, MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2)
                Call ResetDisplayInReadingFailure(MyCtl)
                If Len(NewTitle) <= MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2 Then
                    NewTitle = Left(NewTitle & New String(" "c, MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2), MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2)
                ElseIf Len(NewTitle) > MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2 Then
                    NewTitle = NewTitle.Substring(0, MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2)
                End If
            Else
                Call ResetDisplayInReadingFailure(MyCtl)
                ' Otherwise the text comes from the control's interpreted hex value. An empty
                ' value falls back to '#' characters, and a leading 0x or 0X is stripped so only
                ' hex digits remain.
                NewTitle = MyCtl.DatoHex_Interpretato
                If Len(NewTitle) = 0 Then
                    NewTitle = New String("#"c, MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2)
                    If Len(NewTitle) <= MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2 Then
                        NewTitle = Left(NewTitle & New String(" "c, MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2), MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2)
                    ElseIf Len(NewTitle) > MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2 Then
                        NewTitle = NewTitle.Substring(0, MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2)
                    End If
                Else

                    If Len(NewTitle) > 1 Then
                        If Left(UCase(NewTitle), 2) = "0X" Then
                            NewTitle = Right(NewTitle, Len(NewTitle) - 2)
                        End If
                    End If
                End If

                ' A short value is padded with '?' to size * 2 characters. For example, size 4
                ' with the value 0x1A2B gives 1A2B????. Longer text is not trimmed here.
                If Len(NewTitle) < MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2 Then
                    NewTitle = Left(NewTitle & New String("?"c, MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2), MyCtl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2)
                End If
            End If
            Dim TrovatoOK As Boolean
            ' GetMemoryDumpControl does not report a missing key through TrovatoOK.
            MyButton = GetMemoryDumpControl(MyCtl.MyKeyInCollection, TrovatoOK)
            ' Row and header height is 19 pixels at 96 DPI, scaled by the screen font size. For
            ' example, 144 gives 19 * 1.5 = 28.5, which CInt rounds to 28.
            Dim myfontsize As Integer = CInt(19 * (GallaNor.FontModule.GetScreenFontSize(My.Forms.frmMDI) / 96.0))
            Dim PrivateVarAddress As ULong = MyCtl.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue

            MyScreenFont = MyButton.MyFont
            ' Both fonts are forced to 8-point Courier New. A fixed-width font keeps the hex
            ' groups, the header markers and the column widths computed below (8 pixels per
            ' character) aligned.
            If MyScreenFont.FontFamily.Name <> "Courier New" Or Not CInt(MyScreenFont.Size) = 8 Then MyButton.MyFont = New Font("Courier New", 8)
            With MyButton.MyDump
                MyGridFont = MyButton.MyGridFont
                If MyGridFont.FontFamily.Name <> "Courier New" Or Not CInt(MyGridFont.Size) = 8 Then MyButton.MyGridFont = New Font("Courier New", 8)
                MyButton.MyGridColumnHeadersHeight = myfontsize
                ' Columns are created only when the grid has none: a hex column and an ASCII
                ' column, with the top-left cell labelled Address and the row header at least 100
                ' pixels wide.
                If .Columns.Count = 0 Then
                    .Columns.Clear()
                    .Columns.Add("1", "")
                    .Columns.Add("ASCII", "ASCII")
                    .TopLeftHeaderCell.Value = "Address"
                    If MyButton.MyGridRowHeadersWidth < 100 Then MyButton.MyGridRowHeadersWidth = 100
                    NuoveRighe = True
                Else
                End If
                ' Rows past n_righe are removed from the end and missing rows are appended, so the
                ' grid ends with exactly one row per 16 bytes.
                For k = .Rows.Count - 1 To n_righe Step -1
                    .Rows.RemoveAt(k)
                Next k
                If n_righe - .Rows.Count > 0 Then .Rows.Add(n_righe - .Rows.Count)

                For k = 0 To .Rows.Count - 1 Step 1
                    If Not MyButton.MyGridRowHeight(k) = myfontsize Then MyButton.MyGridRowHeight(k) = myfontsize
                Next k
                ' NuoveRighe starts True and nothing here clears it, so column widths and headers
                ' are recomputed on every call.
                If NuoveRighe Then

                    ''This calculates How the Field of a Word is Wide
                    BytePerGruppo = CShort(byteCount * 2 + 16 / AddressSize - 1)

                    ' Imposto la larghezza complessiva del controllo di visualizzazione del dump
                    'This calculates the Width of the first column that seperates the address by the rest of memory dump
                    TW2 = (8 * BytePerGruppo)
                    ' The hex column needs 32 digits plus one space between each of the 16 /
                    ' AddressSize groups. With AddressSize 4 that is 32 + 4 - 1 = 35 characters,
                    ' or 280 pixels at 8 per character.
                    If (Not MyButton(0) = TW2) Then
                        MyButton(0) = TW2
                    End If
                    'This calculates the Width of the Second Only ASCII Columns
                    i_soffset = CInt(8 * (byteCount * 2) / 2)
                    ' The ASCII column holds 16 characters, 8 * 32 / 2 = 128 pixels.
                    If (Not MyButton(1) = i_soffset) Then
                        MyButton(1) = i_soffset
                    End If
                    ' Total width is the row header plus both columns plus 33 pixels. With a
                    ' 100-pixel header and AddressSize 4 this is 100 + 280 + 128 + 33 = 541.
                    NewWidth = CInt(MyButton.MyGridRowHeadersWidth + TW2 + i_soffset + 33)
                Else
                    NewWidth = CInt(MyButton.MyGridRowHeadersWidth + MyButton(0) + MyButton(1) + 33)
                End If
                If .Columns.Count = 0 Or NuoveRighe Then
                    Address_Gridrow_header = ""
                    ' The header labels each byte with '*' and the last hex digit of the low
                    ' address byte plus that byte's offset. A dump starting at 0x2003 reads
                    ' *3*4*5...*F*0*1*2, one two-character label per byte, under the matching data
                    ' digits.
                    offset = CStr(Val("&h" & Right(Hex(PrivateVarAddress), 2)))
                    For byteoffset = 0 To 16 - 1

                        NewOffset = CShort(Val(offset) + byteoffset)
                        Address_Gridrow_header = Address_Gridrow_header & "*" & Right(Hex(NewOffset), 1)
                    Next
                    History_OR = ""
                    ' The 32-character label string is cut into groups of AddressSize * 2
                    ' characters joined by spaces, matching the grouping of the data rows. The
                    ' trailing space is then removed.
                    For k = 1 To CShort(16 / AddressSize)

                        History_OR = History_OR & Mid(Address_Gridrow_header, 1 + (k - 1) * (AddressSize * 2), AddressSize * 2) & " " ' la lunghezza di una word è di Nbyte * 2 caratteri

                    Next

                    History_OR = Left(History_OR, Len(History_OR) - 1)
                    If .Columns(0).HeaderText <> History_OR Then .Columns(0).HeaderText = History_OR

                    ' Each row header is the start address of its row, 16 bytes apart. Starting at
                    ' 0x2003, row 2 shows 0x2013.
                    For j = 1 To n_righe
                        If CStr(.Rows(j - 1).HeaderCell.Value) <> "0x" & Hex(PrivateVarAddress + (j - 1) * (byteCount)) Then
                            .Rows(j - 1).HeaderCell.Value = "0x" & Hex(PrivateVarAddress + (j - 1) * (byteCount))
                        End If
                    Next

                    ' Height covers the column header and every row plus a margin scaled by
                    ' DefaultColumnCount. It is capped at the screen height less a margin scaled
                    ' the same way.
                    If .Rows.Count > 0 Then
                        'Restituisco l'altezza del Controllo
                        Height = CInt(MyButton.MyGridColumnHeadersHeight + MyButton.MyGridRowHeight(0) * (.Rows.Count) + 2 + 150 / MdiController.DefaultColumnCount)
                    End If
                    If Height > System.Windows.Forms.Screen.FromControl(MyButton).Bounds.Height - 2490 / MdiController.DefaultColumnCount Then
                        Height = CInt(System.Windows.Forms.Screen.FromControl(MyButton).Bounds.Height - 2490 / MdiController.DefaultColumnCount)
                    End If
                Else
                    'Anteprima
                    Height = CInt(MyButton.ControlHeight)
                End If

                ' BackUp_OK records whether either dimension changed.
                BackUp_OK = False


                ' Width is applied only when GetChildKind returns 0. Other window kinds keep their
                ' current width.
                If GetChildKind() <> 0 Then
                    'No Problem
                Else
                    If MyButton.ControlWidth <> NewWidth Then
                        MyButton.ControlWidth = NewWidth
                        BackUp_OK = True
                    Else
                    End If
                End If

                ' The stored height always includes the dump title height.
                If MyButton.ControlHeight <> Height + MyButton.MyMemoryDumpTitleHeight Then
                    MyButton.ControlHeight = Height + MyButton.MyMemoryDumpTitleHeight
                    BackUp_OK = True
                End If


                ' After a selected control is resized, the alignment groups are cleared and the
                ' selection is refreshed against the new bounds.
                If FaseStati_e_Allarmi And BackUp_OK Then
                    If MyCtl.Selected Then
                        AlignmentGroups.Clear()
                        Call RefreshSelection(3, False)

                    End If
                End If


                ' Each row takes 32 hex characters. The last partial row keeps its real digits for
                ' the ASCII column, while its hex column is padded with '_' to 32. For example, 20
                ' bytes give 40 characters, so row 2 gets the final 8 digits followed by 24
                ' underscores.
                For j = 1 To n_righe
                    If Len(NewTitle) - (j - 1) * Word < Word Then
                        riga(0, j) = Right(NewTitle, Len(NewTitle) - (j - 1) * Word)
                        riga(1, j) = riga(0, j)
                        riga(0, j) = Left(riga(0, j) & New String("_"c, Word), Word)
                    Else
                        riga(1, j) = Mid(NewTitle, 1 + (j - 1) * Word, Word)
                        riga(0, j) = riga(1, j)
                    End If
                    History_OR = ""
                    ' The row's hex text is regrouped into AddressSize-byte words separated by
                    ' spaces. The ASCII text is decoded from the unpadded digits, one character
                    ' per byte.
                    For k = 1 To CShort(16 / AddressSize)

                        History_OR = History_OR & Mid(riga(0, j), 1 + (k - 1) * (AddressSize * 2), AddressSize * 2) & " " ' la lunghezza di una word è di Nbyte * 2 caratteri

                    Next


                    riga(0, j) = Trim(History_OR)
                    riga(1, j) = LandaVik.StringModule.STRING_FROM_HEX(riga(1, j), CInt(Len(riga(1, j)) / 2))


                    ' Cells are written only when their text differs.
                    If CStr(.Rows(j - 1).Cells(0).Value) <> riga(0, j) Then .Rows(j - 1).Cells(0).Value = riga(0, j)
                    If CStr(.Rows(j - 1).Cells(1).Value) <> riga(1, j) Then .Rows(j - 1).Cells(1).Value = riga(1, j)
                Next j
            End With
            ' Marks the dump as sized once rows, widths and contents have been set.
            MyButton.DumpDimensionato = True
        End Sub

        ''' <summary>
        ''' Looks up any control by key. Any exception from the lookup or cast is printed through
        ''' SuperDebugPrint and reported as TrovatoOK False with RitCtl Nothing; PlaceControl relies
        ''' on this to exit early.
        ''' </summary>
        Overloads Sub TryGetControl(ByVal MyKeyInCollection1 As String, ByRef TrovatoOK As Boolean, ByRef RitCtl As System.Windows.Forms.Control)
            Try
                RitCtl = CType(ControlsByKey.Item(MyKeyInCollection1), System.Windows.Forms.Control)
                TrovatoOK = True
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                RitCtl = Nothing
                TrovatoOK = False
            End Try
        End Sub

        ''' <summary>
        ''' This getter, like the other typed getters below except GetPotentiometerControl, sets
        ''' TrovatoOK True before the lookup and never sets it False. A failed lookup or cast is
        ''' therefore not signalled through the flag.
        ''' </summary>
        Overloads Function GetMemoryDumpControl(ByVal MyKeyInCollection1 As String, ByRef TrovatoOK As Boolean) As Controllo_tipo_memorydump
            TrovatoOK = True
            GetMemoryDumpControl = DirectCast(ControlsByKey.Item(MyKeyInCollection1), Controllo_tipo_memorydump)
        End Function

        Overloads Function GetMeasureControl(ByVal MyKeyInCollection As String, ByRef TrovatoOK As Boolean) As Controllo_tipo_misura
            TrovatoOK = True
            GetMeasureControl = DirectCast(ControlsByKey.Item(MyKeyInCollection), Controllo_tipo_misura)
        End Function

        ''' <summary>
        ''' Contains is checked first, so a missing key yields Nothing with TrovatoOK False.
        ''' </summary>
        Overloads Function GetPotentiometerControl(ByVal MyKeyInCollection As String, ByRef TrovatoOK As Boolean) As Controllo_tipo_potenziometro
            TrovatoOK = True
            If ControlsByKey.Contains(MyKeyInCollection) Then
                GetPotentiometerControl = CType(ControlsByKey.Item(MyKeyInCollection), Controllo_tipo_potenziometro)
            Else
                TrovatoOK = False
                GetPotentiometerControl = Nothing
            End If
        End Function

        Overloads Function GetLedc(ByVal MyKeyInCollection As String, ByRef TrovatoOK As Boolean) As Controllo_tipo_led
            TrovatoOK = True
            GetLedc = CType(ControlsByKey.Item(MyKeyInCollection), Controllo_tipo_led)
        End Function

        Overloads Function GetPlainControl(ByVal MyKeyInCollection As String, ByRef TrovatoOK As Boolean) As System.Windows.Forms.Control
            TrovatoOK = True
            GetPlainControl = CType(ControlsByKey.Item(MyKeyInCollection), System.Windows.Forms.Control)
        End Function

        Overloads Function GetCalibrationArrayControl(ByVal MyKeyInCollection As String, ByRef TrovatoOK As Boolean) As Controllo_tipo_CalibrationArray
            TrovatoOK = True
            GetCalibrationArrayControl = CType(ControlsByKey.Item(MyKeyInCollection), Controllo_tipo_CalibrationArray)
        End Function

        ''' <summary>
        ''' Sets a potentiometer's orientation (0 horizontal, 1 vertical, cast to Orientation) and
        ''' sizes its layout from the largest measurements of its title and value text.
        ''' </summary>
        Sub SetPotentiometerOrientation(ByVal MyCtl As CtrlWinClass, ByVal NewOrientamento As Integer)
            Dim CTLASG As Controllo_tipo_potenziometro
            Dim BackupOk As Boolean
            Dim hdb As Single = 0
            Dim wls As Single = 0
            Dim wlsautoscroll As Single
            Dim hdbautoscroll As Single

            ' In the programming window, vertical orientation is allowed only with a calibration
            ' password and StoreMapVisibility; otherwise 1 becomes 0.
            If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione And (Not DeviceLinkModule.HasCalibrationPassword(MyCtl) Or Not MyCtl.StoreMapVisibility) Then
                If NewOrientamento = 1 Then
                    NewOrientamento = 0
                End If
            End If
            CTLASG = GetPotentiometerControl(MyCtl.MyKeyInCollection, BackupOk)
            CTLASG.MyCursor.LinearScales(0).Orientation = CType(NewOrientamento, Orientation)


            'Determino altezza HDB E wLs
            Call MeasureControlText(MyCtl, CTLASG.MyPotTitle.Text, wlsautoscroll, hdbautoscroll)
            ' Across the title and value text, hdb keeps the larger first measurement and wls
            ' keeps the larger second one.
            If hdb < wlsautoscroll Then hdb = wlsautoscroll
            If wls < hdbautoscroll Then wls = hdbautoscroll

            ' The value text is measured with a trailing space.
            Call MeasureControlText(MyCtl, CTLASG.MyValueText & " ", wlsautoscroll, hdbautoscroll)
            If hdb < wlsautoscroll Then hdb = wlsautoscroll
            If wls < hdbautoscroll Then wls = hdbautoscroll

            ' hdb has a floor of 80 for a vertical control in the programming window and 39
            ' otherwise. wls then gets 4 pixels of padding.
            If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione And NewOrientamento = 1 Then
                If hdb < 80 Then hdb = 80
            Else
                If hdb < 39 Then hdb = 39
            End If
            wls = wls + 4

            ' In the horizontal layout, column 0 is at least 122 wide and the height is two wls
            ' rows plus 39; a measured 14 becomes 18 and gives 75. With StoreMapVisibility the
            ' height is raised to at least 24 plus three times the padded font size.
            If NewOrientamento = 0 Then
                'Orizzontale
                If hdb < 122 Then hdb = 122
                CTLASG.SetMainLayoutColumnStyleWidth(0, hdb)
                Dim My_Height As Single = wls * 2 + 39

                Dim myfontsize As Single = PotentiometerCalibrationModule.AddHeaderPadding(MyCtl.ControlFont.Size)
                If MyCtl.StoreMapVisibility Then
                    If My_Height < 24 + myfontsize * 3 Then
                        My_Height = CInt(24 + myfontsize * 3)
                    End If
                End If
                CTLASG.ControlHeight = My_Height

                ' Rows 0 and 2 of the cursor layout both get the wls height.
                CTLASG.SetCursorLayoutRowStyleHeight(0, wls)
                CTLASG.SetCursorLayoutRowStyleHeight(2, wls)

                Call RefreshPotentiometer(MyCtl)

            Else
                'Verticale
                CTLASG.SetMainLayoutColumnStyleWidth(0, hdb)
                Dim myfontsize As Single = PotentiometerCalibrationModule.AddHeaderPadding(MyCtl.ControlFont.Size)

                ' In the vertical layout, height is 122 plus two wls rows. With StoreMapVisibility
                ' it is raised to at least 4 plus three times the padded font size.
                CTLASG.ControlHeight = 122 + (2 * wls)
                If MyCtl.StoreMapVisibility Then
                    If CTLASG.ControlHeight < 4 + myfontsize * 3 Then
                        CTLASG.ControlHeight = CInt(4 + myfontsize * 3)
                    End If
                End If
                CTLASG.SetCursorLayoutRowStyleHeight(0, wls)
                CTLASG.SetCursorLayoutRowStyleHeight(2, wls)

                Call RefreshPotentiometer(MyCtl)

            End If
        End Sub
        ''' <summary>
        ''' Returns the first linear scale's orientation as its integer value.
        ''' </summary>
        Function GetPotentiometerOrientation(ByVal MyCtl As CtrlWinClass) As Integer
            Dim MyPot As Controllo_tipo_potenziometro
            Dim BackUp_OK As Boolean
            MyPot = GetPotentiometerControl(MyCtl.MyKeyInCollection, BackUp_OK)
            GetPotentiometerOrientation = CType(MyPot.MyCursor.LinearScales(0).Orientation, Integer)
        End Function
        ''' <summary>
        ''' Only fetches the potentiometer control by key.
        ''' </summary>
        Sub RefreshPotentiometer(ByVal MyCtl As CtrlWinClass)
            Dim CTLASG As Controllo_tipo_potenziometro
            Dim BackupOk As Boolean
            CTLASG = GetPotentiometerControl(MyCtl.MyKeyInCollection, BackupOk)

        End Sub

        ''' <summary>
        ''' The result does not depend on the fetched control; every call returns True.
        ''' </summary>
        Function CanShowPotentiometer(ByVal MyCtl As CtrlWinClass) As Boolean
            Dim CTLASG As Controllo_tipo_potenziometro
            Dim BackupOk As Boolean
            CTLASG = GetPotentiometerControl(MyCtl.MyKeyInCollection, BackupOk)
            Return True
        End Function

        ''' <summary>
        ''' Shows or hides the potentiometer's side grid and sets its widths. A Nothing control is
        ''' ignored.
        ''' </summary>
        Sub Set_Pot_SideGridSize(ByVal MyCtl As CtrlWinClass, ByVal MyPot As Controllo_tipo_potenziometro)

            If MyPot Is Nothing Then Exit Sub
            Dim MaxControlSize As Integer = 0
            ' In the programming window, controls span the content panel minus the VScrollBarO
            ' width and a 10-pixel margin, for example 800 - 17 - 10 = 773.
            If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione Then MaxControlSize = ContentPanel.ClientSize.Width - ContentPanel.Controls("VScrollBarO").Width - 10
            ' The side grid is shown only with a calibration password, a correctly loaded linked
            ' table and StoreMapVisibility. It is given one column if it has none.
            If DeviceLinkModule.HasCalibrationPassword(MyCtl) And MyPot.TabellaCollegatacaricataCorrettamente Then
                If MyCtl.StoreMapVisibility Then
                    If MyPot.MySideGrid.Columns.Count = 0 Then MyPot.MySideGrid.Columns.Add("0", "")
                    If Not MyPot.MySideGrid.Visible Then MyPot.MySideGrid.Visible = True
                    If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione Then
                        If MyPot.ControlWidth <> MaxControlSize Then MyPot.ControlWidth = MaxControlSize
                    Else
                        ' Outside the programming window the width is column 0 plus the value
                        ' returned by InizializzaTabellaVerticaleDuePotenziometroEBordo.
                        If MyPot.ControlWidth <> MyPot.GetMainLayoutColumnStyleWidth(0) + InizializzaTabellaVerticaleDuePotenziometroEBordo(MyCtl) Then MyPot.ControlWidth = CInt(MyPot.GetMainLayoutColumnStyleWidth(0) + InizializzaTabellaVerticaleDuePotenziometroEBordo(MyCtl))
                    End If

                Else
                    ' With the side grid hidden, column 1 collapses to 0. The programming window
                    ' stretches the control, the main layout and column 0 to the full width, while
                    ' other windows shrink the control to column 0.
                    If MyPot.MySideGrid.Visible Then MyPot.MySideGrid.Visible = False
                    MyPot.SetMainLayoutColumnStyleWidth(1, 0)
                    If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione Then
                        If MyPot.ControlWidth <> MaxControlSize Then MyPot.ControlWidth = MaxControlSize
                        If MyPot.GetMainLayoutWidth() <> MaxControlSize Then MyPot.SetMainLayoutWidth(MaxControlSize)
                        If MyPot.GetMainLayoutColumnStyleWidth(0) <> MaxControlSize Then MyPot.SetMainLayoutColumnStyleWidth(0, MaxControlSize)
                    Else
                        If MyPot.ControlWidth <> CInt(MyPot.GetMainLayoutColumnStyleWidth(0)) Then MyPot.ControlWidth = CInt(MyPot.GetMainLayoutColumnStyleWidth(0))
                    End If
                End If
            Else
                ' The same collapse applies when the password or the linked table is missing.
                If MyPot.MySideGrid.Visible Then MyPot.MySideGrid.Visible = False
                MyPot.SetMainLayoutColumnStyleWidth(1, 0)
                If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione Then
                    If MyPot.ControlWidth <> MaxControlSize Then MyPot.ControlWidth = MaxControlSize
                    If MyPot.GetMainLayoutWidth() <> MaxControlSize Then MyPot.SetMainLayoutWidth(MaxControlSize)
                    If MyPot.GetMainLayoutColumnStyleWidth(0) <> MaxControlSize Then MyPot.SetMainLayoutColumnStyleWidth(0, MaxControlSize)


                Else
                    If MyPot.ControlWidth <> CInt(MyPot.GetMainLayoutColumnStyleWidth(0)) Then MyPot.ControlWidth = CInt(MyPot.GetMainLayoutColumnStyleWidth(0))
                End If
            End If
            ' Repaints after all width changes.
            MyPot.Refresh()

        End Sub

        ''' <summary>
        ''' Positions MyCtl's control and, when it is updatable, refreshes or lays it out by type.
        ''' Modalita, ForceLettura and DumpTipoRefresh are passed to the layout routines, and
        ''' ReadyForDisplay goes to RefreshCalibrationArray.
        ''' </summary>
        Sub PlaceControl(ByVal Modalita As Boolean, ByRef MyCtl As CtrlWinClass, Optional ByVal IDXZ As Integer = -1, Optional ByRef ReadyForDisplay As Boolean = False, Optional ByVal AggiornaCtl As Boolean = True, Optional ByVal ForceLettura As Boolean = True, Optional ByVal DumpTipoRefresh As Boolean = False)
            Dim OrdineDiDisplay As Integer
            Dim MaxControlSize As Single = 0
            Dim hdbautoscroll As Single = 0
            Dim wlsautoscroll As Single = 0
            Dim LarghezzaTesto As Single
            Dim AltezzaTesto As Single
            Dim JustFind As Boolean
            Dim TrovatoCtl As Boolean

            Dim MaxOffset As Integer

            ' In the programming window, controls are stacked in one column starting at (5, 5).
            ' MaxOffset is the left edge and OrdineDiDisplay is the top.
            If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione Then
                MaxControlSize = ContentPanel.ClientSize.Width - ContentPanel.Controls("VScrollBarO").Width - 10
                Dim TrovatoCaption As Boolean = True
                MaxOffset = 5
                OrdineDiDisplay = 5

                ' Write orders are visited in a rotation that starts at the scroll bar value, with
                ' 0 treated as 1. With 4 orders and value 3, the indices visited are 2, 3, 0, 1.
                For j = 0 To _writeOrders.Count - 1

                    Dim vsbScrollbarvalue As Integer = CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).Value
                    If vsbScrollbarvalue = 0 Then vsbScrollbarvalue = 1

                    Dim z As Integer = j + vsbScrollbarvalue - 1
                    If Not (z < _writeOrders.Count) Then z -= _writeOrders.Count

                    Dim NuovoOrderder As Integer = _writeOrders(z)
                    ' Heights of the window's updatable controls met before MyCtl's write order
                    ' are added to the top. Once MyCtl's order is reached, TrovatoCaption turns
                    ' False and later controls add no height.
                    For Each GtA In DisplayState.ControlCache(WindowIndex).Values
                        If Not GtA.CtrlAggiornabile Then Continue For
                        If Not GtA.OrdineScritturaPerLogStoreEChart = NuovoOrderder Then Continue For

                        If GtA.OrdineScritturaPerLogStoreEChart = MyCtl.OrdineScritturaPerLogStoreEChart Then

                            TrovatoCaption = False
                        ElseIf TrovatoCaption Then

                            Dim contt As New System.Windows.Forms.Control
                            Call TryGetControl(GtA.MyKeyInCollection, TrovatoCtl, contt)

                            If TrovatoCtl Then OrdineDiDisplay += contt.Size.Height

                        End If

                        ' Every updatable control in the window is measured, whether it comes
                        ' before or after MyCtl. The widest caption (the description for LEDs, the
                        ' built label otherwise) goes into hdbautoscroll. The widest auxiliary
                        ' text, when UMisEn is 1, goes into wlsautoscroll. Both values are passed
                        ' to the layout routines below.
                        Dim Caption As String = ""
                        Select Case GtA.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_LED
                                Caption = GtA.CustomDescription
                            Case Else
                                Caption = BuildLabelText(GtA, GtA.CustomTitle)
                        End Select

                        If Len(Trim(Caption)) > 0 Then
                            Call MeasureTextSize(GtA.ControlFont, Caption, LarghezzaTesto, AltezzaTesto)
                            If LarghezzaTesto > hdbautoscroll Then hdbautoscroll = LarghezzaTesto
                        End If


                        If GtA.UMisEn = 1 And Trim(GtA.CustomAuxiliaryText) <> "" Then

                            Call MeasureTextSize(GtA.ControlFont, GtA.CustomAuxiliaryText, LarghezzaTesto, AltezzaTesto)
                            If LarghezzaTesto > wlsautoscroll Then wlsautoscroll = LarghezzaTesto

                        End If


                    Next

                Next
            Else

                ' In other windows, the unzoomed position is divided by DefaultPageRows for X and
                ' DefaultColumnCount for Y, then snapped to the form's grid. A changed value is
                ' written back scaled up; for example, X 1234 / 10 gives 123, and a snap to 120
                ' stores 1200.
                MaxOffset = CInt(MyCtl.ControlUnzoomedXPosition / MdiController.DefaultPageRows)
                OrdineDiDisplay = CInt(MyCtl.ControlUnzoomedYPosition / MdiController.DefaultColumnCount)
                Dim NewOk As Integer = DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(MaxOffset)
                Dim NewOk2 As Integer = DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(OrdineDiDisplay)
                If Not MaxOffset = NewOk Then
                    MaxOffset = NewOk
                    MyCtl.ControlUnzoomedXPosition = MaxOffset * MdiController.DefaultPageRows
                End If
                If Not OrdineDiDisplay = NewOk2 Then
                    OrdineDiDisplay = NewOk2
                    MyCtl.ControlUnzoomedYPosition = OrdineDiDisplay * MdiController.DefaultColumnCount
                End If
            End If
            ' The control must exist in ControlsByKey; otherwise nothing is moved or laid out.
            Dim ctl As New System.Windows.Forms.Control
            Call TryGetControl(MyCtl.MyKeyInCollection, JustFind, ctl)
            If Not JustFind Then Exit Sub
            ' Programming-window controls are drawn at ratio 1, and others use the form's
            ' background ratio.
            If GetChildKind() = CalibrationWindowLoader.WindowResult.Programmazione Then
                CType(ControlsByKey(MyCtl.MyKeyInCollection), IDisplayControl).SizeRatio = 1
            Else
                CType(ControlsByKey(MyCtl.MyKeyInCollection), IDisplayControl).SizeRatio = DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
            End If
            ' Left and top are set only when they differ.
            If CType(ControlsByKey(MyCtl.MyKeyInCollection), IDisplayControl).ControlLeft <> MaxOffset Then CType(ControlsByKey(MyCtl.MyKeyInCollection), IDisplayControl).ControlLeft = MaxOffset
            If CType(ControlsByKey(MyCtl.MyKeyInCollection), IDisplayControl).ControlTop <> OrdineDiDisplay Then CType(ControlsByKey(MyCtl.MyKeyInCollection), IDisplayControl).ControlTop = OrdineDiDisplay

            If MyCtl.CtrlAggiornabile = True Then
                If AggiornaCtl Then Call DisegnaCurveCtl(MyCtl)


                ' IDXZ 1 or 11 only makes the control visible. Any other value reapplies the font,
                ' the layout for the control's type, the colors and the calibration array.
                If IDXZ = 1 Or IDXZ = 11 Then
                    If Not CType(ControlsByKey(MyCtl.MyKeyInCollection), System.Windows.Forms.Control).Visible Then CType(ControlsByKey(MyCtl.MyKeyInCollection), System.Windows.Forms.Control).Visible = True
                Else

                    Call EnsureControlFont(MyCtl)

                    Select Case MyCtl.tipo
                        Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                            Call LayoutControlParts(MyCtl, Modalita, 0, 0, MaxControlSize, hdbautoscroll, wlsautoscroll)
                        Case 1, 123
                            Call LayoutTitleOnly(MyCtl, 0, 0, MaxControlSize)
                        ' Types 124 and 125 get no layout here.
                        Case 124, 125
                        Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                            Call ConfigureMemoryDump(MyCtl, ForceLettura, 0, MaxControlSize)
                        Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                            Call ConfigureGauge(MyCtl, 0, MaxControlSize)
                        Case CtrlTypeEnum.CTRL_TIPO_POT
                            Call ConfigurePotentiometer(MyCtl, Modalita, DumpTipoRefresh)
                        Case CtrlTypeEnum.CTRL_TIPO_LED
                            Call ConfigureLed(MyCtl, 0, MaxControlSize, hdbautoscroll)
                    End Select
                    Call ApplyColors(MyCtl)
                    Call RefreshCalibrationArray(MyCtl, ReadyForDisplay)

                End If
            End If
        End Sub

        ''' <summary>
        ''' Replaces a font with a non-positive size or an empty name by a copy of
        ''' DisplayState.DisplayFont and sets DataModified. The control style is applied on every
        ''' call.
        ''' </summary>
        Private Sub EnsureControlFont(ByVal myCtl As CtrlWinClass)
            If myCtl.ControlFont.Size <= 0 Or myCtl.ControlFont.Name = "" Then
                myCtl.ControlFont = New Font(DisplayState.DisplayFont.Name, DisplayState.DisplayFont.Size, DisplayState.DisplayFont.Style)
                DataModified = True
            End If

            Call ApplyControlStyle(myCtl)
        End Sub

    End Class

End Namespace
