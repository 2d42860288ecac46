Imports LandaVik
Imports GallaNor
Imports IxneLor

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Applies the address, size and bytes per row typed in rows 3, 5 and 6 of the general grid to
    ''' the current window, and sets the window title from them.
    ''' </summary>
    Public Sub VerificaAddressMemDump()

        ' If any of the three rows is disabled, nothing is read or changed.
        If Not EnabledRow(GeneralGrid, 3) Or Not EnabledRow(GeneralGrid, 5) Or Not EnabledRow(GeneralGrid, 6) Then Exit Sub

        Dim Indirizzo_str As String = GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value

        'aggiunto 26/11/2019 perchè quando uno modifica il valore delle grid ritorna col visible
        
        Dim Nuovo_Size As Integer = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)

        'FOLLOW AGGIUNTE 20/10/2011
        'per evitare crash se mettono dei byte strani oppure un numero troppo alto
        Try
            ' A size that cannot be parsed or does not fit an Integer goes to the catch, which
            ' puts 1 in the cell and parses that instead, so the size becomes 1.
            Nuovo_Size = CInt(ValTollerante_BinEsaDecSeparatori(CStr(GeneralGrid.Rows(5).Cells(_valueColumnIndex).Value), False))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            GeneralGrid.Rows(5).Cells(_valueColumnIndex).Value = 1
            Nuovo_Size = CInt(ValTollerante_BinEsaDecSeparatori(CStr(GeneralGrid.Rows(5).Cells(_valueColumnIndex).Value), False))
        End Try
        Dim myVarAddressBASEESIZE As New VallaLin.MyVarAddressAndSize
        myVarAddressBASEESIZE = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize
        ' The calculation below is done on the clone. The current window keeps its old address and
        ' size until the end, so the two can still be compared.
        Dim Control_BASEESIZE As VallaLin.CtrlWinClass = DisplayControl.DisplayWindowManager.CurrentWindow.Clone
        Dim indice_numero_riga_destro As Integer
        ' Bytes per row become a power-of-two exponent: 1, 2, 4, 8 and 16 give 0 to 4, so 8 gives
        ' 3 because 2^3 = 8. Any other value leaves the exponent at 0.
        Select Case CInt(GeneralGrid.Rows(6).Cells(_valueColumnIndex).Value)
            Case 1
                indice_numero_riga_destro = 0
            Case 2
                indice_numero_riga_destro = 1
            Case 4
                indice_numero_riga_destro = 2
            Case 8
                indice_numero_riga_destro = 3
            Case 16
                indice_numero_riga_destro = 4
            Case 3
        End Select


        'aggiunta l'istruzione seguente pur essende dentro Me.CalcolaIndirizzoASize per rendere trasparente il form property: se dentro il campoaddress c'è un address invece dell'espressione allora fam uscire
        'l'indirizzo risolto con lo switch
        Control_BASEESIZE.VarAddressAndSize.CalcolaIndirizzoASize(App.Devices.MdiController.ServerNodes(0).ECTCommObj, Control_BASEESIZE.DbMisBasePuro_get, AppState.DisplayState.IsTooltipShown, Indirizzo_str, 0)
        ' This is set after the address calculation so the size from the grid replaces whatever
        ' the calculation left.
        Control_BASEESIZE.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = Nuovo_Size
        'serve per ricostruire immediatamente il nuovo size a priori per il caso in cui questo evolve a seconda delle variabili (esempio ei DINT[%MW0]
        If Control_BASEESIZE.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.Dynamic_address_engdepend Then Control_BASEESIZE.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = Nuovo_Size
        ' The text widths are cleared and the form is marked modified only when the address, the
        ' size or the row width has changed.
        If DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.Equals(Control_BASEESIZE.VarAddressAndSize) = False Or _
            DisplayControl.DisplayWindowManager.CurrentWindow.EsponenteBase2NByteMemDumpRiga <> indice_numero_riga_destro Then
            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
            _modified = True
        End If
        'fine
        'FINE FOLLOW AGGIUNTE

        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented = False Or Control_BASEESIZE.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.Engineering_cost_Address Then
            ' The title is the resolved address in hex, so 4096 gives "0x1000". An
            ' engineering-cost address adds the table index, as in "0x1000(*5)".
            DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle = "0x" + Hex(Control_BASEESIZE.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue)
            If Control_BASEESIZE.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.Engineering_cost_Address Then DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle += "(" + "*" + Trim(Str(Control_BASEESIZE.VarAddressAndSize.VarSource.StaticTableIndex)) + ")"

        Else
            ' For ELF-oriented devices, other than engineering-cost addresses, the typed text
            ' itself becomes the title.
            DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle = Indirizzo_str
        End If
        DisplayControl.DisplayWindowManager.CurrentWindow.EsponenteBase2NByteMemDumpRiga = indice_numero_riga_destro
        DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize = Control_BASEESIZE.VarAddressAndSize
        'fine della follow del 20/10/2011
        GeneralGrid.Rows(6).Cells(_valueColumnIndex).Value = CType(GeneralGrid.Rows(6).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(indice_numero_riga_destro).ToString

        'questo metodo guarda nella griglia del form proprieta da cui deriva se il contenuto del campo address e' di formato ok, 
        'e lo restituisce come un booleano all'oggetto chiamante per aver un feedback sull'accettabilita' del formato visualizzabile
        'a tale casella (ammette come accettabili solo *NN o [0x]XXXX ; sono ammesse al max solo una coppia di 0x[XXXX] o 0x[YYYY] o 0x[YYYY]*[NN] e nient'altro:
        'se trova combinazioni diverse perdite dei caratteri successivi al secondo 0x

    End Sub

    ''' <summary>
    ''' Tells whether the address typed in row 3 has an accepted form. ELF-oriented devices accept
    ''' anything. Otherwise only "*" with digits, or "0x" with one to eight hex digits, is accepted.
    ''' The clean-up works on a local copy, and the cell keeps what was typed.
    ''' </summary>
    Public Function Contenuto_memadr_ok() As Boolean
        Dim schema_is_OK As Boolean, u As String
        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented Then
            schema_is_OK = True
        Else
            schema_is_OK = False
            Dim Contenuto_campo_memadr As String = GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value
            ' Empty or one-character text is never accepted.
            If Len(Contenuto_campo_memadr) > 1 Then
                'azzoppo tutto quello che non comincia con un 0x oppure con un asterisco per consentire la semplice digitazione dei caratteri streamati senza creare problemi
                If Strings.Left(UCase(Contenuto_campo_memadr), 2) <> "0X" And Strings.Left(Contenuto_campo_memadr, 1) <> "*" Then
                    Contenuto_campo_memadr = ""
                Else
                    ' introdotta questa parte per l'inserimento sicuro da tastiera sfruttando la regola che finora si perdono gli altri caratteri
                    'a destra di un 0x dopo un eventuale asterisco inizialef: questa pacificazione viene fatta solo se la stringa comincia con 0x
                    If InStr(Contenuto_campo_memadr, "*", CompareMethod.Binary) > 1 Then
                        Dim Pos_Asterisco As Integer = InStr(Contenuto_campo_memadr, "*", CompareMethod.Binary)
                        Dim sx As String = Strings.Left(Contenuto_campo_memadr, Pos_Asterisco - 1)
                        Dim dx As String
                        If Pos_Asterisco < Len(Contenuto_campo_memadr) Then dx = Strings.Right(Contenuto_campo_memadr, Len(Contenuto_campo_memadr) - Pos_Asterisco) Else dx = ""
                        Contenuto_campo_memadr = sx + dx
                    Else
                        If InStr(Contenuto_campo_memadr, "*", CompareMethod.Binary) = 1 Then
                            ' A lone asterisk is rejected.
                            If Len(Contenuto_campo_memadr) = 1 Then
                                ' posso essere nel caso che l'utente scriva il 'cannoncino' come primo carattere; azzoppo i tentativi precedenti di scrittura dello'*'
                                'dovuti a problemi di concorrenza di thread
                            Else
                                Dim parte_OK As String = Strings.Right(Contenuto_campo_memadr, Len(Contenuto_campo_memadr) - 1)
                                ' Non-digits are dropped: "*1a2" becomes "*12" and is accepted,
                                ' while "*ab" leaves "*" and is rejected.
                                Contenuto_campo_memadr = "*" + MASCHERA_INPUT_STRINGA_CUSTOM(parte_OK, "0123456789", "")
                                If Len(Contenuto_campo_memadr) > 1 Then schema_is_OK = True
                            End If
                        Else
                            ' The bare prefix "0x" is rejected.
                            If UCase(Contenuto_campo_memadr) = "0X" Then
                                ' posso essere nel caso che l'utente scriva "0[]" come primo carattere; azzoppo i tentativi precedenti di scrittura de "0["
                                'dovuti a problemi di concorrenza di thread
                            Else
                                ' il campo non e' una stringa ma inizia con 0X
                                If Len(Contenuto_campo_memadr) > 1 Then
                                    If InStr(UCase(Contenuto_campo_memadr), "X") > 0 And InStr(UCase(Contenuto_campo_memadr), "X") <> 2 Then
                                        Contenuto_campo_memadr = "0x"
                                    Else
                                        If InStr(UCase(Contenuto_campo_memadr), "0X") > 1 Then ' va eliminata la x a destra
                                            Dim Pos_B_address As Integer = InStr(UCase(Contenuto_campo_memadr), "0X")
                                            Dim sx As String = Strings.Left(Contenuto_campo_memadr, Pos_B_address - 1)
                                            Dim dx As String
                                            If Pos_B_address + 1 < Len(Contenuto_campo_memadr) Then dx = Strings.Right(Contenuto_campo_memadr, Len(Contenuto_campo_memadr) - (Pos_B_address + 1)) Else dx = ""
                                            Contenuto_campo_memadr = sx + dx
                                            Mid(Contenuto_campo_memadr, InStr(UCase(Contenuto_campo_memadr), "0X", CompareMethod.Text)) = ""
                                        Else
                                            If InStr(UCase(Contenuto_campo_memadr), "0X") = 1 Then
                                                u = UCase(Strings.Right(Contenuto_campo_memadr, Len(Contenuto_campo_memadr) - 2))
                                                ' Only hex digits are kept, in upper case.
                                                Contenuto_campo_memadr = "0x" + MASCHERA_INPUT_STRINGA_CUSTOM(u, "0123456789ABCDEF", "")
                                                ' Two characters means no digits, and more than ten
                                                ' means over eight digits: "0x12345678" passes,
                                                ' "0x123456789" does not.
                                                If Len(Contenuto_campo_memadr) = 2 Or Len(Contenuto_campo_memadr) > 10 Then
                                                    schema_is_OK = False
                                                Else
                                                    schema_is_OK = True
                                                End If
                                            Else
                                                ' il campo address non parte con "0[]" : fam uscire le call user
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return schema_is_OK
    End Function

    ''' <summary>
    ''' Fills the grids for a text control. With Title, the title row, the global font row and the
    ''' fixed black and white colour rows are filled as well. Without it, only the control's own
    ''' font and colours are refreshed.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_TESTO(Optional ByVal Title As Boolean = True)
        If Title = True Then
            GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle
            ' The title row is shown only when the active window's title mode is 1.
            GeneralGrid.Rows(8).Visible = AppState.DisplayState.DisplayForms(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex()).CountSelected() = 1
            ' The grid is resized after the title is set so that its full text fits.
            GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)


            'righina font
            ColorGrid.Rows(0).Cells(_valueColumnIndex).Value = StringaFonte(AppState.DisplayState.DisplayFont)
            ' 0 converts to False, so the global font row is hidden, while 1 shows a row.
            ColorGrid.Rows(0).Visible = 0

            'ColoreFC
            ColorGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = Color.Black
            ColorGrid.Rows(2).Visible = 1

            'ColoreBK
            ColorGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.White
            ColorGrid.Rows(4).Visible = 1
        End If

        ColorGrid.Rows(1).Cells(_valueColumnIndex).Value = StringaFonte(DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont)
        ' Tag holds the Font object itself, while the cell value holds only its text.
        ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont
        ColorGrid.Rows(1).Visible = 1

        'valori di fore e background
        ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueForecolor)
        ColorGrid.Rows(3).Visible = 1
        ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueBackcolor)
        ColorGrid.Rows(5).Visible = 1


        'rende visibili value end e value option
        DisplayControl.DisplayWindowManager.ColumnFlags(11) = True
        DisplayControl.DisplayWindowManager.ColumnFlags(13) = True

        ColorGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ' The grid is resized after filling so the columns fit the new values.
        ColorGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub


End Class
End Namespace
