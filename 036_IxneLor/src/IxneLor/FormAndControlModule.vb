Imports System
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports GallaNor.Stringclass
Imports GallaNor.Colors
Imports GallaNor.EvneZa
Imports GallaNor.CommonModuleAC
Imports GallaNor.MSODE_ResourceNames
Imports GallaNor.FontModule
Imports LandaVik.StringModule
Imports TorriRix.WindowWrapper
Imports LandaVik.RegistryUtilityModule
Namespace IxneLor
Public Module FormAndControlModule

#Region "Funzioni pubbliche for general utility"

    ''' <summary>
    ''' BothDirections True sets the computed size even when it is smaller than the current one;
    ''' False only enlarges.
    ''' </summary>
    Public Sub SettaFontMenu(ByVal forma As System.Windows.Forms.Form, ByVal BothDirections As Boolean, ByVal screenBasedMultiplier As Single)
        SettaFontMenuPrincipale(forma, BothDirections, screenBasedMultiplier)
    End Sub

    ''' <summary>
    ''' Types are matched exactly. A class derived from MenuStrip, ToolStrip or Bar falls to the
    ''' Else branch, where only its child controls are visited and its items are never resized.
    ''' </summary>
    Private Sub SettaFontMenuPrincipale(ByVal o As Control, ByVal s As Boolean, ByVal v As Single)
        If Not (o Is Nothing) Then
            ' Determino il tipo del controllo.
            Dim controllo As Control
            ' Se sul controllo corrente è definibile il font, allora lo faccio.
            For Each controllo In o.Controls

                If controllo.GetType Is GetType(System.Windows.Forms.MenuStrip) Then

                    ' Only menu items, drop-down buttons and plain buttons are resized.
                    ' Separators, labels, combo boxes and other item types keep their fonts.
                    For j As Integer = 0 To CType(controllo, System.Windows.Forms.MenuStrip).Items.Count - 1
                        If CType(controllo, System.Windows.Forms.MenuStrip).Items(j).GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                            With CType(CType(controllo, System.Windows.Forms.MenuStrip).Items(j), ToolStripMenuItem)

                                ' Without s the font only grows: a new size of 10 replaces 9 but
                                ' leaves 12 alone. Only the family is kept. Font(FontFamily,
                                ' Single) builds a regular font, so bold or italic is lost.
                                If RecalcCustomFontSize(v) > .Font.Size Or s Then
                                    .Font = New Font(.Font.FontFamily, RecalcCustomFontSize(v))
                                End If
                            End With

                            SettaFontMenuSubMenu(CType(CType(controllo, System.Windows.Forms.MenuStrip).Items(j), ToolStripMenuItem), RecalcCustomFontSize(v), s)

                        ElseIf CType(controllo, System.Windows.Forms.MenuStrip).Items(j).GetType Is GetType(System.Windows.Forms.ToolStripDropDownButton) Then

                            With CType(CType(controllo, System.Windows.Forms.MenuStrip).Items(j), ToolStripDropDownButton)

                                If RecalcCustomFontSize(v) > .Font.Size Or s Then
                                    .Font = New Font(.Font.FontFamily, RecalcCustomFontSize(v))
                                End If
                            End With

                            FindDropDownItemsRecursive(CType(CType(controllo, System.Windows.Forms.MenuStrip).Items(j), ToolStripDropDownButton), RecalcCustomFontSize(v), s)

                        ElseIf CType(controllo, System.Windows.Forms.MenuStrip).Items(j).GetType Is GetType(System.Windows.Forms.ToolStripButton) Then
                            With CType(CType(controllo, System.Windows.Forms.MenuStrip).Items(j), ToolStripButton)

                                If RecalcCustomFontSize(v) > .Font.Size Or s Then
                                    .Font = New Font(.Font.FontFamily, RecalcCustomFontSize(v))
                                End If
                            End With
                        End If
                    Next


                ElseIf controllo.GetType Is GetType(System.Windows.Forms.ToolStrip) Then
                    For j As Integer = 0 To CType(controllo, System.Windows.Forms.ToolStrip).Items.Count - 1
                        If CType(controllo, System.Windows.Forms.ToolStrip).Items(j).GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                            With CType(CType(controllo, System.Windows.Forms.ToolStrip).Items(j), ToolStripMenuItem)

                                If RecalcCustomFontSize(v) > .Font.Size Or s Then
                                    .Font = New Font(.Font.FontFamily, RecalcCustomFontSize(v))
                                End If
                            End With

                            SettaFontMenuSubMenu(CType(CType(controllo, System.Windows.Forms.ToolStrip).Items(j), ToolStripMenuItem), RecalcCustomFontSize(v), s)

                        ElseIf CType(controllo, System.Windows.Forms.ToolStrip).Items(j).GetType Is GetType(System.Windows.Forms.ToolStripDropDownButton) Then
                            With CType(CType(controllo, System.Windows.Forms.ToolStrip).Items(j), ToolStripDropDownButton)

                                If RecalcCustomFontSize(v) > .Font.Size Or s Then
                                    .Font = New Font(.Font.FontFamily, RecalcCustomFontSize(v))
                                End If
                            End With

                            FindDropDownItemsRecursive(CType(CType(controllo, System.Windows.Forms.ToolStrip).Items(j), ToolStripDropDownButton), RecalcCustomFontSize(v), s)

                        ElseIf CType(controllo, System.Windows.Forms.ToolStrip).Items(j).GetType Is GetType(System.Windows.Forms.ToolStripButton) Then
                            With CType(CType(controllo, System.Windows.Forms.ToolStrip).Items(j), ToolStripButton)

                                If RecalcCustomFontSize(v) > .Font.Size Or s Then
                                    .Font = New Font(.Font.FontFamily, RecalcCustomFontSize(v))
                                End If
                            End With

                        End If
                    Next


                ElseIf controllo.GetType Is GetType(DevComponents.DotNetBar.Bar) Then

                    ' Only the Bar's own font is set. Its items are not walked and its child
                    ' controls are not visited.
                    If RecalcCustomFontSize(v) > controllo.Font.Size Or s Then
                        'È il padre dei bar, allora ridimensiono il padre
                        controllo.Font = New Font(controllo.Font.FontFamily, RecalcCustomFontSize(v))

                    End If


                Else
                    ' SE si tratta di un figlio corrente, chiamo la funzione stessa
                    SettaFontMenuPrincipale(controllo, s, v)
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' The parameter order here is size first, then the flag, the reverse of
    ''' SettaFontMenuPrincipale. Nested menu items recurse, buttons are leaves, and other item types
    ''' are skipped.
    ''' </summary>
    Private Sub SettaFontMenuSubMenu(ByVal o As ToolStripMenuItem, ByVal s As Single, ByVal v As Boolean)
        If Not (o Is Nothing) Then

            Dim sub_menu As ToolStripMenuItem

            For j As Integer = 0 To o.DropDownItems.Count - 1
                If o.DropDownItems(j).GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                    sub_menu = CType(o.DropDownItems(j), ToolStripMenuItem)

                    With sub_menu

                        If s > .Font.Size Or v Then
                            .Font = New Font(.Font.FontFamily, s)
                        End If
                    End With

                    SettaFontMenuSubMenu(sub_menu, s, v)

                ElseIf o.DropDownItems(j).GetType Is GetType(System.Windows.Forms.ToolStripButton) Then
                    With CType(o.DropDownItems(j), ToolStripButton)

                        If s > .Font.Size Or v Then
                            .Font = New Font(.Font.FontFamily, s)
                        End If
                    End With

                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only ToolStripMenuItem children are resized at this level. A ToolStripButton placed directly
    ''' under the drop-down button keeps its font, while SettaFontMenuSubMenu does resize buttons
    ''' further down.
    ''' </summary>
    Public Sub FindDropDownItemsRecursive(ByVal parent As ToolStripDropDownButton, ByVal FS As Single, ByVal BothDirections As Boolean)
        If Not (parent Is Nothing) Then

            Dim sub_item As ToolStripMenuItem

            For j As Integer = 0 To parent.DropDownItems.Count - 1
                If parent.DropDownItems(j).GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                    sub_item = CType(parent.DropDownItems(j), ToolStripMenuItem)

                    With sub_item

                        If FS > .Font.Size Or BothDirections Then .Font = New Font(.Font.FontFamily, FS)

                    End With

                    SettaFontMenuSubMenu(sub_item, FS, BothDirections)
                End If
            Next

        End If
    End Sub

    Public Sub MaximizeFormWithCeiling(ByVal myscreen As System.Windows.Forms.Screen, ByVal frm As Form, ByVal ceiling_value As Integer)

        Dim appareatotaleutilizzabile As Rectangle

        AreaUtile(myscreen, appareatotaleutilizzabile)

        Dim accumulatore As Rectangle

        accumulatore = appareatotaleutilizzabile

        ' Location, set below, replaces this Left with the working area's X.
        frm.Left = appareatotaleutilizzabile.Left

        ' When the working area already starts below ceiling_value, the form fills it unchanged.
        ' Otherwise the top moves to ceiling_value and the distance it moved is taken off the
        ' height. For example, an area of 0,0,1920x1040 with ceiling 60 gives Y 60 and height 980.
        If appareatotaleutilizzabile.Top > ceiling_value Then
            accumulatore.Y = appareatotaleutilizzabile.Top
        Else
            accumulatore.Y = ceiling_value
            accumulatore.Height = accumulatore.Height - (ceiling_value - appareatotaleutilizzabile.Top)
        End If

        frm.Size = New System.Drawing.Size(accumulatore.Width, accumulatore.Height)
        frm.Location = New System.Drawing.Point(accumulatore.X, accumulatore.Y)

    End Sub

    Public Sub MaximizeForm(ByVal myscreen As System.Windows.Forms.Screen, ByVal frm As Form)

        Dim appareatotaleutilizzabile As Rectangle

        AreaUtile(myscreen, appareatotaleutilizzabile)

        Dim accumulatore As Rectangle

        accumulatore = appareatotaleutilizzabile

        frm.Size = New System.Drawing.Size(accumulatore.Width, accumulatore.Height)
        frm.Location = New System.Drawing.Point(accumulatore.X, accumulatore.Y)

    End Sub


    ''' <summary>
    ''' WorkingArea excludes taskbars and docked application bars.
    ''' </summary>
    Public Sub AreaUtile(ByVal myscreen As System.Windows.Forms.Screen, ByRef RCT As Rectangle)
        RCT = myscreen.WorkingArea
    End Sub


    ''' <summary>
    ''' Any exception from the setter is swallowed and the form keeps its previous value.
    ''' </summary>
    Public Sub TryTopAlignment(ByVal frm As System.Windows.Forms.Form, ByVal Top As Integer)
        Try
            frm.Top = Top
        Catch
        End Try
    End Sub

    Public Sub TryLeftAlignment(ByVal frm As System.Windows.Forms.Form, ByVal left As Integer)
        Try
            frm.Left = left
        Catch
        End Try
    End Sub

    Public Sub TryHeightAlignment(ByVal frm As System.Windows.Forms.Form, ByVal Height As Integer)
        Try
            frm.Height = Height
        Catch
        End Try
    End Sub

    Public Sub TryWidthAlignment(ByVal frm As System.Windows.Forms.Form, ByVal Width As Integer)
        Try
            frm.Width = Width
        Catch
        End Try
    End Sub

    ' Funzione che mi ritorna l'elemento corrente sulla griglia specificata
    Public Function GetCurrentItem(ByVal Griglia As DataGridView, ByVal NomeColonna As String) As String
        ' SelectedRows holds only fully selected rows, so with cell selection it is empty and ""
        ' is returned. Entry 0 is not necessarily the lowest row index.
        If Griglia.SelectedRows.Count > 0 Then
            GetCurrentItem = CStr(Griglia.SelectedRows(0).Cells(NomeColonna).Value)
        Else
            GetCurrentItem = ""
        End If
    End Function
    ' Funzione che setta l'elemento corrente in una griglia specificata
    Public Sub SetCurrentItem(ByVal Griglia As DataGridView, ByVal NomeColonna As String, ByVal Elemento As String)

        Dim i As Integer
        ' The loop stops at the first row whose cell text equals Elemento. Earlier selections are
        ' not cleared and CurrentCell does not move. With no match the selection stays as it was.
        For i = 0 To Griglia.Rows.Count - 1
            If Not IsDBNull(Griglia.Rows(i).Cells(NomeColonna).Value) AndAlso CStr(Griglia.Rows(i).Cells(NomeColonna).Value) = Elemento Then
                Griglia.Rows(i).Selected = True
                Exit Sub
            End If
        Next i

    End Sub
    ' Funzione che cambia il font specificato ad un Form e a tutte
    ' le sue proprietà.
    Public Sub ChangeFont(ByVal aForm As System.Windows.Forms.Form, _
         ByVal aFont As System.Drawing.Font, ByVal diciottino As Integer)
        Dim ControlEnum As ControlsCollection
        Dim Control As Control
        Dim MDIeness As System.Windows.Forms.Form

        ' Controllo se il form ha dei figli.
        If aForm.HasChildren Then
            ' The form's own Font is not changed, only its descendants. MDI children are walked
            ' explicitly below. The loop variable is typed Control, so each call reaches the
            ' Control overload.
            ControlEnum = New ControlsCollection(aForm)
            ' Eseguo un'enumerazione di tutti i controlli del form.
            For Each Control In ControlEnum.Controls
                ' Richiamo questa funzione ricorsivamente per ogni controllo.
                ChangeFont(Control, aFont, diciottino)
            Next
        End If

        If aForm.IsMdiContainer Then
            For Each MDIeness In aForm.MdiChildren
                ' Richiamo questa funzione ricorsivamente per ogni controllo.
                If MDIeness.HasChildren Then
                    ControlEnum = New ControlsCollection(MDIeness)
                    ' Eseguo un'enumerazione di tutti i controlli del form.
                    For Each Control In ControlEnum.Controls
                        ' Richiamo questa funzione ricorsivamente per ogni controllo.
                        ChangeFont(Control, aFont, diciottino)
                    Next
                End If
            Next
        End If

    End Sub
    ' Funzione che cambia il font specificato ad un controllo e a tutte
    ' le sue proprietà.
    Public Sub ChangeFont(ByVal aControl As System.Windows.Forms.Control, _
     ByVal aFont As System.Drawing.Font, ByVal diciottino As Integer)
        Dim gr1 As System.Drawing.Graphics

        ' Skipping a ProgressBar also skips anything inside it. Each remaining control gets its
        ' own Font copy that keeps the style, unit and charset of aFont.
        gr1 = aControl.CreateGraphics()
        Dim Control As Control

        ' Controllo se il controllo ha dei figli.
        If aControl.HasChildren Then
            ' Eseguo un'enumerazione di tutti i controlli del controllo.
            For Each Control In aControl.Controls
                ' Evito di modificare i controlli ProgressBar perchè vanno in crash.
                If Not TypeOf Control Is ProgressBar Then
                    ' Definisco la nuova proprietà.
                    Control.Font = New Font(aFont.Name, aFont.Size, aFont.Style, _
                    aFont.Unit, aFont.GdiCharSet, aFont.GdiVerticalFont)
                    ' Richiamo questa funzione in modo ricorsivo
                    ChangeFont(Control, aFont, diciottino)
                    ' Se sono su una griglia, voglio adattare le dimensioni
                    ' delle righe in modo da visualizzare le lineette giuste
                    If TypeOf Control Is DataGridView Then
                        Dim t3 As System.Drawing.SizeF
                        Dim t4 As Integer

                        ' Row height is the measured height of "Mg" plus 4, with diciottino as the
                        ' minimum. Assigning the Single result to an Integer rounds it, so 15.3
                        ' gives 19, while 12 gives 16 and is raised to 18 when diciottino is 18.
                        ' The new height applies to the row template and to every existing row.
                        t3 = DimensionestringaGenerico(gr1, "Mg", aFont)
                        t4 = t3.Height + 4
                        If t4 < diciottino Then t4 = diciottino

                        CType(Control, DataGridView).RowTemplate.Height = t4
                        For Each r As DataGridViewRow In CType(Control, DataGridView).Rows
                            r.Height = t4
                        Next
                    End If
                    ' Richiamo la funzione grafica di refresh
                    Control.Refresh()
                End If
            Next
        End If
        gr1.Dispose()
    End Sub

    ' Funzione che mi permette di convertire i valori scalari da twips
    ' a pixel, in pratica divide per 15, ma questo per sicurezza l'ho fatto.
    Public Function TwipsToPixelsX(ByVal ctrl As System.Windows.Forms.Control, ByVal valore As Integer) As Integer
        Dim g As System.Drawing.Graphics

        g = ctrl.CreateGraphics
        ' The factor is 1440 twips per inch divided by the DPI, rounded to an integer before
        ' dividing. At 96 DPI the factor is 15, so 150 returns 10; at 144 DPI it is 10.
        TwipsToPixelsX = CInt(valore / CInt(1440 / (g.DpiX)))
        g.Dispose()
    End Function

    ' Funzione che mi permette di convertire i valori scalari da twips 
    ' a pixel, in pratica divide per 15, ma questo per sicurezza l'ho fatto.
    Public Function TwipsToPixelsY(ByVal ctrl As System.Windows.Forms.Control, ByVal valore As Integer) As Integer
        Dim g As System.Drawing.Graphics

        g = ctrl.CreateGraphics()
        TwipsToPixelsY = CInt(valore / CInt(1440 / (g.DpiY)))
        g.Dispose()
    End Function

    ' Funzione che mi permette di convertire i valori scalari da pixel
    ' a twips, in pratica moltiplica per 15, ma questo per sicurezza l'ho fatto.
    Public Function PixelsToTwipsX(ByVal ctrl As System.Windows.Forms.Control, ByVal valore As Integer) As Integer
        Dim g As System.Drawing.Graphics

        g = ctrl.CreateGraphics()
        ' The X version rounds the multiplier first and the Y version does not. At 110 DPI, 1000
        ' gives 13000 here (1000*13) but 13091 in the Y version (1000*13.09).
        PixelsToTwipsX = CInt(valore * (CInt(1440 / (g.DpiX))))
        g.Dispose()
    End Function

    ' Funzione che mi permette di convertire i valori scalari da pixel
    ' a twips, in pratica moltiplica per 15, ma questo per sicurezza l'ho fatto.
    Public Function PixelsToTwipsY(ByVal ctrl As System.Windows.Forms.Control, ByVal valore As Integer) As Integer
        Dim g As System.Drawing.Graphics

        g = ctrl.CreateGraphics()
        PixelsToTwipsY = CInt(valore * (1440 / (g.DpiY)))
        g.Dispose()

    End Function

    ' Funzione che mi permette di convertire i colori sottoforma di interi 
    ' in colori .NET.
    Public Function GetNETColorFromInt(ByVal colore As Integer) As Color
        ' OLE colours are laid out as 0x00BBGGRR, so 255 gives pure red and &HFF0000 gives pure
        ' blue.
        GetNETColorFromInt = System.Drawing.ColorTranslator.FromOle(colore)
    End Function


    ' Funzione che mi permette di convertire i colori .NET in 
    ' colori sottoforma di interi.
    Public Function GetIntColorFromNET(ByRef colore As Color) As Integer
        GetIntColorFromNET = System.Drawing.ColorTranslator.ToOle(colore)
    End Function

    ''''' Corregge la rappresentazione della scrollbar verticale della griglia, risolve un bug introdotto col framework 2.0  
    ''''' Funziona ma non é una buona pratica
    Public Sub CorreggiRappresentazioneVerticalScrollBarDataGridView(ByVal DataGridViewObj As DataGridView)

        ' forzo la redraw della griglia aggiornando l'altezza della riga 0
        If DataGridViewObj.Rows.Count > 0 Then
            ' This call needs row 0 to exist. Updating its height makes the grid lay out again
            ' before Refresh.
            DataGridViewObj.UpdateRowHeightInfo(0, True)
        End If

        DataGridViewObj.Refresh()

    End Sub

    Public Sub CorreggiRappresentazioneHorizontalScrollBarDataGridView(ByVal DataGridViewObj As DataGridView)


        Dim LastCol As Integer

        LastCol = DataGridViewObj.Columns.Count

        DataGridViewObj.Refresh()

    End Sub

    ''' <summary>Questa sub rende temporaneamente invisibile una riga in un datagridview bindato
    ''' </summary>
    Public Sub RendoInvisibileRigaBindata(ByVal ListaCampi As System.Windows.Forms.DataGridView, ByVal Indice As Integer)
        Try
            ' Hiding the row that holds the current cell of a bound grid throws. The handler then
            ' moves the current cell to the same column of the next row and retries. On the last
            ' row nothing happens and the row stays visible. A second failure, or a grid without a
            ' current cell, raises to the caller.
            ListaCampi.Rows(Indice).Visible = False

        Catch ex As Exception
            If ListaCampi.Rows.Count > Indice + 1 Then
                ListaCampi.CurrentCell = ListaCampi.Rows(Indice + 1).Cells(ListaCampi.CurrentCell.ColumnIndex)
                ListaCampi.Rows(Indice).Visible = False
            End If

        End Try

    End Sub

    ''' <summary>Questa sub rende visibile una riga in un datagridview bindato
    ''' </summary>
    Public Sub RendoVisibileRigaBindata(ByVal ListaCampi As System.Windows.Forms.DataGridView, ByVal Indice As Integer)
        Try
            ' This follows the same retry rule as RendoInvisibileRigaBindata, moving the current
            ' cell to the next row first.
            ListaCampi.Rows(Indice).Visible = True
        Catch ex As Exception
            If ListaCampi.Rows.Count > Indice + 1 Then
                ListaCampi.CurrentCell = ListaCampi.Rows(Indice + 1).Cells(ListaCampi.CurrentCell.ColumnIndex)
                ListaCampi.Rows(Indice).Visible = True
            End If
        End Try
    End Sub

    ''''' Funzione che mi calcola il Top attuale 
    Public Function ActualTop(ByVal frm As System.Windows.Forms.Form) As Integer
        Dim l As Integer

        ' l is one side border, half the width the frame adds. The result is the vertical frame
        ' minus top and bottom borders of that size. For example, width 816 on client 800 gives l
        ' 8, and height 639 on client 600 gives 39 - 16 = 23.
        l = CInt(((frm.Width - frm.ClientSize.Width) / 2))
        ActualTop = frm.Height - frm.ClientSize.Height - (2 * l)
    End Function

    Public Function Gestione_InputBox(ByVal owner As System.Windows.Forms.Form, ByVal APPA_Title As String, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal Linguasel As String, ByVal ID As Short, ByVal Arg() As String, ByVal default_Renamed As String, ByVal goodkey As String, Optional ByRef CancelInout As Boolean = False, Optional ByVal ParolaMode As Boolean = False) As String

        Dim filtro As String = ""

        Dim titolo As String = ""
        Dim testo As String = ""

        Dim default_key As String = ""
        Dim input_key As String = ""

        Dim annullato As Boolean
        Dim inputtype As String = ""
        Dim cfrow() As DataRow

        ' The key is "INP" followed by ID with no padding, so ID 12 looks up 'INP12'. With no
        ' matching row the prompt stays empty.
        cfrow = ApplicationMenu.Tables("InputBox").Select("ID = 'INP" & Format(ID, "#0") & "'")

        If cfrow.Length > 0 Then

            testo = StringaNonNull(cfrow(0).Item(Linguasel))
            inputtype = StringaNonNull(cfrow(0).Item("TYPE"))
        End If

        cfrow = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & inputtype & "'")
        If cfrow.Length > 0 Then

            ' The title is the application title plus the localised name of the input type. With
            ' no type row it stays empty.
            titolo = APPA_Title + " - " + CStr(cfrow(0).Item(Linguasel))
        End If


        Dim ST1 As New GallaNor.Stringclass
        Dim WUB As String = ""
        Dim currentstring As String = testo
        WUB = ST1.Sprintf(currentstring, Arg, Nothing, Nothing, Nothing)
        ' If Sprintf returns the text unchanged, Arg(0), when present and non-empty, is appended
        ' on a new line instead.
        If WUB <> currentstring Then
            testo = WUB
        Else
            If Not (Arg Is Nothing) Then
                If Arg.Length > 0 Then
                    If Arg(0) <> "" Then
                        ' Aggiungo il dato in coda al messaggio c'est - un goffo tentativo di garantirmi la retrocompatibilita'.
                        testo = testo + vbCrLf + Arg(0)
                    End If
                End If
            End If
        End If


        titolo = titolo.Replace("''", "'")
        testo = testo.Replace("''", "'")

        default_key = default_Renamed

        ' The prompt repeats until MASCHERA_INPUT_STRINGA_CUSTOM returns the typed value unchanged
        ' against goodkey. Each rejected entry comes back in its filtered form as the new default.
        ' Cancel leaves the loop at once.
        Do

            input_key = CustomInputBox(owner, ApplicationMenu, Linguasel, testo, titolo, "", default_key, annullato, False, ParolaMode, False, 0)

            If annullato Then Exit Do

            filtro = MASCHERA_INPUT_STRINGA_CUSTOM(input_key, goodkey, "")

            If filtro = input_key Then Exit Do
            default_key = filtro

        Loop

        ' On cancel the returned string is whatever CustomInputBox gave back, unfiltered, so
        ' callers check CancelInout first.
        Gestione_InputBox = input_key
        CancelInout = annullato

    End Function

    Public Function Gestione_ToolTip(ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal ID As String, Optional ByVal Arg() As String = Nothing) As String

        'Impongo che almeno la lingua L1 debba essere presente
        If LinguaSel = "" Then LinguaSel = "L1"

        Gestione_ToolTip = GallaNor.EvneZa.GetMenuItem(ApplicationMenu, "ToolTip", LinguaSel, ID, "", Nothing, False)

        Dim ST1 As New GallaNor.Stringclass
        Dim WUB As String = ""
        Dim currentstring As String = Gestione_ToolTip
        WUB = ST1.Sprintf(currentstring, Arg, Nothing, Nothing, Nothing)

        ' This uses the same rule as the input box: Arg(0) is appended on a new line only when
        ' Sprintf changed nothing.
        If WUB <> currentstring Then
            Gestione_ToolTip = WUB
        Else
            If Not (Arg Is Nothing) Then
                If Arg.Length > 0 Then
                    If Arg(0) <> "" Then
                        ' Aggiungo il dato in coda al messaggio c'est - un goffo tentativo di garantirmi la retrocompatibilita'.
                        Gestione_ToolTip += vbCrLf + Arg(0)
                    End If
                End If
            End If
        End If

        Gestione_ToolTip = Gestione_ToolTip.Replace("''", "'")

    End Function


    '''' Funzione di gestione centralizzata MsgBox e Icone associate
    '''' Restituisce il valore ottenuto dalla funzione MsgBox. In particolare permette il controllo dei duplicati negli ID
    '''' Cerca la corrispondenza FORM + ID e quindi preleva il messaggio e il tipo icona associato
    '''' La differenziazione per form consente di evitare l'uso degli stessi ID per tutte le MsgBox 
    ''''
    Public Function Gestione_MsgBox(ByVal owner As Form, ByVal APPATitle As String, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, Optional ByVal Arg() As String = Nothing) As MsgBoxResult

        Dim titolo As String = ""
        Dim msgbox_content As String = ""
        Dim type_key As String = "W"
        Dim icondesc As String
        ' &H30 is 48, the value of both MsgBoxStyle.Exclamation and MessageBoxIcon.Exclamation. It
        ' is used when no MsgBox_Types row matches or when ICON fails ValidEsa0x.
        Dim msgboxicon As UInt64 = &H30S

        Dim cfrow() As DataRow

        'Impongo che almeno la lingua L1 debba essere presente
        If LinguaSel = "" Then LinguaSel = "L1"

        ' The key is "MSG" followed by ID with no padding, so ID 7 looks up 'MSG7'. With no
        ' matching row the text stays empty and type key "W" is used. tipo alone decides the
        ' buttons; the dataset supplies only the text and the icon.
        cfrow = ApplicationMenu.Tables("MsgBox").Select("ID = 'MSG" & Format(ID, "#0") & "'")

        If cfrow.Length > 0 Then
            msgbox_content = StringaNonNull(cfrow(0).Item(LinguaSel))
            type_key = StringaNonNull(cfrow(0).Item("TYPE"))
        End If
        ' lo devo interpretare in qualche modo..
        cfrow = CommonMenu.Tables("MsgBox_Types").Select("ID = '" & type_key & "'")
        If cfrow.Length > 0 Then
            ' icona
            icondesc = CStr(cfrow(0).Item("ICON"))

            If ValidEsa0x(icondesc) Then
                msgboxicon = ValEsa(icondesc)


            End If

        End If

        titolo = APPATitle
        ' Doubled single quotes are collapsed after DatoCondito has inserted Arg, so quotes inside
        ' the arguments are collapsed too.
        msgbox_content = DatoCondito(msgbox_content, Arg).Replace("''", "'")

        ' Aggiunto qui perche' e' piu' facile da gestire
        Gestione_MsgBox = Gestione_MsgBox(owner, titolo, msgbox_content, tipo, CType(msgboxicon, MessageBoxIcon))

    End Function

    ''' <summary>Wrapper della MsgBox proprietaria, ginnastica utile alla risoluzione del problema di centratura</summary>
    ''' <remarks>
    '''<list type="example">
    '''       MsgBox_Wrapper(Me, a_bc.ID_GestisciRilievo, MUOBJGetres("FMUgestrilMsgDefaultBit"), MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation)
    '''</list>
    ''' </remarks>
    Public Function Gestione_MsgBox(ByVal ownerform As Windows.Forms.Form, _
                                     ByVal Title As String, _
                                     ByVal MessageContent As String, _
                                     ByVal buttons As MsgBoxStyle, _
                                     ByVal micona As MessageBoxIcon) As MsgBoxResult

        ' The icon arrives as MessageBoxIcon and is cast back to MsgBoxStyle here. Both enums give
        ' Critical/Error 16, Question 32, Exclamation 48 and Information 64 the same numbers, so
        ' the value does not change.
        Return MessageBoxPresenter.ShowCenteredMessageBox(ownerform, MessageContent, Title, buttons, CType(micona, MsgBoxStyle))

    End Function

    ' Metodo conce RegistryUtility
    Public Function Carico_lingua_form(ByVal ApplicationMenu As DataSet, ByVal LinguaSel As String, ByVal controllo As Control, ByVal frmname As String, ByVal DoNotChangeFont As Boolean) As String
        Dim controllocorrente As Control
        Dim filtro As String = ""
        Dim gather As Boolean
        Dim stringa As String
        Dim FontSize As Single = 9
        Dim RegVal As Object

        Dim myColls As New ControlsCollection(controllo)

        ' Recupero l'informazione FontSize della applicazione corrente dal registry 
        RegVal = GetECTClientSettingRegistryValue(False, "Font Size", Nothing)

        ' A missing registry value is created with the default 9. A value that cannot be cast to
        ' Single falls back to 9. A stored value is clamped to 8..11, so 12.5 becomes 11 and 7
        ' becomes 8.
        If RegVal Is Nothing Then
            SetECTClientSettingRegistryValue("Font Size", FontSize)
        Else
            Try
                FontSize = CType(RegVal, System.Single)
            Catch
                FontSize = 9
            End Try

            If FontSize < 8 Then
                FontSize = 8
            End If
            If FontSize > 11 Then
                FontSize = 11
            End If
        End If

        ' The caption comes from the "WINNAME" row of the table named frmname. It is returned even
        ' for frmMDI (compared ignoring case), but that form's own caption and font are left
        ' unchanged.
        stringa = GallaNor.EvneZa.GetMenuItem(ApplicationMenu, frmname, LinguaSel, "WINNAME", "", Nothing, False)

        ' Attenzione non funziona se c'é una variabile di testo

        ' Stringa per correggere il caption del form
        If frmname.ToUpper <> "frmMDI".ToUpper Then
            controllo.Text = stringa
            If DoNotChangeFont = False Then controllo.Font = New Font(controllo.Font.FontFamily, FontSize)

        End If

        ' In this overload fonts only grow. A control already at or above FontSize keeps its size,
        ' and a resized one loses any bold or italic style.
        For Each controllocorrente In myColls.Controls

            If Not controllocorrente.GetType.GetProperty("Font") Is Nothing Then
                ' Controls with these names are skipped entirely: they get neither localised text
                ' nor a font change.
                Select Case controllocorrente.Name

                    ' Particolarita' della finestra Details
                    Case "MyTitle", "MyValue", "MyAuxiliaryText", "MyMemoryDumpTitle", "MyDump", "MyPotTitle", "MyPotValue", "MyCursor"
                        Continue For

                    Case Else
                        filtro = ""
                        Try
                            ' Tag is the lookup key. A Nothing Tag means no text lookup. A Tag
                            ' that CStr cannot convert becomes an empty key and is still looked
                            ' up.
                            filtro = CStr(controllocorrente.Tag)
                        Catch
                            filtro = ""
                        End Try


                        If Not filtro Is Nothing Then

                            Dim testocontrollo As String = GallaNor.EvneZa.GetMenuItem(ApplicationMenu, frmname, LinguaSel, filtro, "", Nothing, gather)


                            ' Text is replaced only when gather comes back True; otherwise the
                            ' design-time text stays.
                            If gather Then
                                controllocorrente.Text = testocontrollo
                            End If
                        End If

                        ' Se si trova un font di dimensioni piu' piccole, lo correggo con il nuovo pari o maggiore
                        If FontSize > (controllocorrente.Font.Size) AndAlso DoNotChangeFont = False Then
                            controllocorrente.Font = New Font(controllocorrente.Font.FontFamily, FontSize)
                        End If

                End Select

            End If

        Next controllocorrente

        myColls = Nothing

        Return stringa

    End Function

    Public Function Carico_lingua_form(ByVal ApplicationMenu As DataSet, _
                                       ByVal LinguaSel As String, _
                                       ByVal controllo As Control, _
                                       ByVal frmname As String, _
                                       ByVal DoNotChangeFont As Boolean, _
                                       ByVal screenBasedMultiplier As Single) As String
        Dim controllocorrente As Control
        Dim filtro As String = ""
        Dim gather As Boolean
        Dim stringa As String
        Dim FontSize As Single

        Dim myColls As New ControlsCollection(controllo)

        ' The size comes from RecalcCustomFontSize, not from the registry as in the other
        ' overload.
        FontSize = RecalcCustomFontSize(screenBasedMultiplier)


        stringa = GallaNor.CommonModuleAC.GetMenuItem(ApplicationMenu, frmname, LinguaSel, "WINNAME", "", Nothing, False)

        ' Attenzione non funziona se c'é una variabile di testo

        ' Stringa per correggere il caption del form
        If frmname.ToUpper <> "frmMDI".ToUpper Then
            controllo.Text = stringa
            If DoNotChangeFont = False Then


                controllo.Font = New Font(controllo.Font.FontFamily, FontSize)
            End If

        End If

        ' Sizes are compared only after CInt rounds both, so fonts can shrink as well as grow, and
        ' small differences are ignored. With FontSize 10.4, a control at 9.6 keeps its font
        ' because both round to 10.
        For Each controllocorrente In myColls.Controls

            ' I controlli derivati dalle style non vengono catturati 
            ' e quindi non mostrano la loro dimensione; al contempo non viene 
            ' catturato il font specificato per lo style

            Dim TypeName As Type

            TypeName = controllocorrente.GetType


            ' This is an exact type match, so a class derived from SuperGridControl goes through
            ' the generic branch below. This branch only sets fonts; it does no Tag text lookup.
            If controllocorrente.GetType Is GetType(DevComponents.DotNetBar.SuperGrid.SuperGridControl) Then

                With CType(controllocorrente, DevComponents.DotNetBar.SuperGrid.SuperGridControl)


                    If .Font Is Nothing Then
                        If DoNotChangeFont = False Then .Font = New Font(.Font.FontFamily, FontSize)
                    Else
                        If CInt(FontSize) <> CInt(.Font.Size) Then
                            If DoNotChangeFont = False Then .Font = New Font(controllocorrente.Font.FontFamily, FontSize)
                        End If
                    End If

                    ' A missing default cell font takes the family of controllo, the container
                    ' being localised. An existing one keeps its own family.
                    If .PrimaryGrid.CellStyles.Default.Font Is Nothing Then
                        If DoNotChangeFont = False Then .PrimaryGrid.CellStyles.Default.Font = New Font(controllo.Font.FontFamily, FontSize)
                    Else
                        If CInt(FontSize) <> CInt(.PrimaryGrid.CellStyles.Default.Font.Size) Then
                            If DoNotChangeFont = False Then .PrimaryGrid.CellStyles.Default.Font = New Font(.PrimaryGrid.CellStyles.Default.Font.FontFamily, FontSize)
                        End If
                    End If

                    ' Each column's header and cell styles are handled separately. A missing style
                    ' font takes controllo's family, and an existing one is rebuilt with the grid
                    ' control's family.
                    For j As Integer = 0 To .PrimaryGrid.Columns.Count - 1
                        If .PrimaryGrid.Columns(j).HeaderStyles.Default.Font Is Nothing Then
                            If DoNotChangeFont = False Then .PrimaryGrid.Columns(j).HeaderStyles.Default.Font = New Font(controllo.Font.FontFamily, FontSize)
                        Else
                            If CInt(FontSize) <> CInt(.PrimaryGrid.Columns(j).HeaderStyles.Default.Font.Size) Then
                                If DoNotChangeFont = False Then .PrimaryGrid.Columns(j).HeaderStyles.Default.Font = New Font(controllocorrente.Font.FontFamily, FontSize)
                            End If
                        End If

                        If .PrimaryGrid.Columns(j).CellStyles.Default.Font Is Nothing Then
                            If DoNotChangeFont = False Then .PrimaryGrid.Columns(j).CellStyles.Default.Font = New Font(controllo.Font.FontFamily, FontSize)
                        Else
                            If CInt(FontSize) <> CInt(.PrimaryGrid.Columns(j).CellStyles.Default.Font.Size) Then
                                If DoNotChangeFont = False Then .PrimaryGrid.Columns(j).CellStyles.Default.Font = New Font(controllocorrente.Font.FontFamily, FontSize)
                            End If
                        End If
                    Next
                End With

            ElseIf Not TypeName.GetProperty("Font") Is Nothing Then
                Select Case controllocorrente.Name

                    ' Particolarita' della finestra Details
                    Case "MyTitle", "MyValue", "MyAuxiliaryText", "MyMemoryDumpTitle", "MyDump", "MyPotTitle", "MyPotValue", "MyCursor"
                        Continue For

                    Case Else
                        filtro = ""
                        Try
                            filtro = CStr(controllocorrente.Tag)
                        Catch
                            filtro = ""
                        End Try


                        If Not filtro Is Nothing Then

                            Dim testocontrollo As String = GallaNor.CommonModuleAC.GetMenuItem(ApplicationMenu, frmname, LinguaSel, filtro, "", Nothing, gather)


                            If gather Then
                                controllocorrente.Text = testocontrollo
                            End If
                        End If



                        ' Se si trova un font di dimensioni diverse, lo correggo con il nuovo


                        If CInt(FontSize) <> CInt(controllocorrente.Font.Size) Then
                            If DoNotChangeFont = False Then controllocorrente.Font = New Font(controllocorrente.Font.FontFamily, FontSize)
                        End If

                End Select

            End If

        Next controllocorrente

        myColls = Nothing

        Return stringa

    End Function

    Private NotInheritable Class MessageBoxPresenter

        Public Shared Function ShowCenteredMessageBox(ByVal ownerform As Windows.Forms.Form, _
                                                      ByVal MessageContent As String, _
                                                      ByVal Title As String, _
                                                      ByVal buttons As MsgBoxStyle, _
                                                      ByVal micona As MsgBoxStyle) As MsgBoxResult

            ' Creo una finestra fantasma per ovviare al problema della centratura vs doppio monitor o 
            ' riposizionamento successivo del form chiamante
            Dim hidden_window As New Form
            Dim the_icon As MessageBoxIcon
            Dim the_buttons As MessageBoxButtons
            Dim the_default_button As MessageBoxDefaultButton

            ' The message box is owned by this borderless, zero-opacity form, which is in turn
            ' owned by the caller's handle when one is given. The form is disposed only after the
            ' modal call returns, so it must stay alive until then.
            With hidden_window
                ' Disabilito la eventuale finestra multiplo aperta, in modo da evitare di spostare il focus ed 
                ' evitare GDIExceptions
                .Owner = Nothing

                ' Per centrare rispetto alla finestra corrente può non essere la più bella soluzione, 
                ' ma risolve il problema di centratura della MsgBox
                .StartPosition = FormStartPosition.CenterParent
                .ShowIcon = False
                .FormBorderStyle = FormBorderStyle.None

                ' Minimizzo l'occhieggiamento del form fantasma
                .Opacity = 0R
                ' Opacity is not shown without a compositing window manager (Mono's X11 driver): an
                ' empty region leaves the form unseen there too.
                .Region = New Region(Rectangle.Empty)

                Dim vr As Rectangle

                vr = SystemInformation.VirtualScreen

                ' The form covers SystemInformation.VirtualScreen, the bounding rectangle of all
                ' monitors, and is placed at 0,0.
                .Size = New Size(vr.Width, vr.Height)
                .Location = New Point(0, 0)

                ' N.B. La finestra fantasma deve essere in fase di Show. 
                If Not (ownerform Is Nothing) Then
                    Dim w32 As IWin32Window

                    w32 = New TorriRix.WindowWrapper(ownerform.Handle)

                    .Show(w32)

                Else
                    .Show()

                End If

                .Focus()

                .BringToFront()
                .TopMost = True

                ' A style value outside these four cases leaves the_icon at zero, so the box shows
                ' no icon.
                Select Case micona

                    Case MsgBoxStyle.Critical
                        the_icon = MessageBoxIcon.Error

                    Case MsgBoxStyle.Exclamation
                        the_icon = MessageBoxIcon.Exclamation

                    Case MsgBoxStyle.Information
                        the_icon = MessageBoxIcon.Information

                    Case MsgBoxStyle.Question
                        the_icon = MessageBoxIcon.Question
                End Select

                ' OkOnly is zero, so only equality can match it. Any extra bit, such as
                ' DefaultButton2 (256) or an icon flag, skips this branch. the_buttons then stays
                ' at zero, which is also MessageBoxButtons.OK.
                If (buttons = MsgBoxStyle.OkOnly) Then
                    the_buttons = the_buttons Or MessageBoxButtons.OK
                    the_default_button = MessageBoxDefaultButton.Button1
                End If

                ' MsgBoxStyle and MessageBoxButtons use the same numbers 0 to 5, so the flags are
                ' OR-ed together instead of assigned. YesNoCancel (3) also passes this OkCancel
                ' test because 3 And 1 is 1, but 1 Or 3 is still 3. RetryCancel (5) passes both
                ' this test and the YesNo test, and 1 Or 4 gives 5 again.
                If (buttons And MsgBoxStyle.OkCancel) = MsgBoxStyle.OkCancel Then
                    the_buttons = the_buttons Or MessageBoxButtons.OKCancel

                    If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                        the_default_button = MessageBoxDefaultButton.Button2
                    Else
                        the_default_button = MessageBoxDefaultButton.Button1

                    End If

                End If

                If (buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
                    the_buttons = the_buttons Or MessageBoxButtons.YesNo

                    If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                        the_default_button = MessageBoxDefaultButton.Button2
                    Else
                        the_default_button = MessageBoxDefaultButton.Button1

                    End If

                End If

                If (buttons And MsgBoxStyle.AbortRetryIgnore) = MsgBoxStyle.AbortRetryIgnore Then
                    the_buttons = the_buttons Or MessageBoxButtons.AbortRetryIgnore

                    If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                        the_default_button = MessageBoxDefaultButton.Button2
                    ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                        the_default_button = MessageBoxDefaultButton.Button3
                    Else
                        the_default_button = MessageBoxDefaultButton.Button1

                    End If

                End If

                If (buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
                    the_buttons = the_buttons Or MessageBoxButtons.YesNoCancel

                    If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                        the_default_button = MessageBoxDefaultButton.Button2
                    ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                        the_default_button = MessageBoxDefaultButton.Button3
                    Else
                        the_default_button = MessageBoxDefaultButton.Button1

                    End If

                End If

                ' Qui la msgBox proprietaria
                Dim msg_result As System.Windows.Forms.DialogResult

                ' Problemi con il parent : vedi il framework 

                msg_result = MessageBox.Show(New TorriRix.WindowWrapper(hidden_window.Handle), MessageContent, Title, the_buttons, the_icon, the_default_button)

                ' Yes, No, OK, Cancel, Retry, Abort and Ignore map through directly. Any other
                ' result comes back as Cancel.
                Select Case msg_result

                    Case DialogResult.Cancel
                        ShowCenteredMessageBox = MsgBoxResult.Cancel

                    Case DialogResult.No
                        ShowCenteredMessageBox = MsgBoxResult.No

                    Case DialogResult.Yes
                        ShowCenteredMessageBox = MsgBoxResult.Yes

                    Case DialogResult.OK
                        ShowCenteredMessageBox = MsgBoxResult.Ok

                    Case DialogResult.Retry
                        ShowCenteredMessageBox = MsgBoxResult.Retry

                    Case DialogResult.Abort
                        ShowCenteredMessageBox = MsgBoxResult.Abort

                    Case DialogResult.Ignore
                        ShowCenteredMessageBox = MsgBoxResult.Ignore

                    Case Else
                        ShowCenteredMessageBox = MsgBoxResult.Cancel

                End Select

                ' La finestra mi serviva solo come fantasma
                hidden_window.Dispose()

            End With

        End Function

        ''' <summary>
        ''' Only OkOnly, YesNo and YesNoCancel set buttons here. YesNoCancel (3) does not match the
        ''' YesNo test, since 3 And 4 is 0. Other styles leave the buttons and default at zero, and
        ''' an unmatched icon stays at zero.
        ''' </summary>
        Public Shared Function BuildTaskDialogInfo(ByVal MessageContent As String, _
                                                   ByVal buttons As MsgBoxStyle, _
                                                   ByVal micona As MsgBoxStyle, _
                                                   ByVal Title As String) As TaskDialogInfo

            Dim the_icon As eTaskDialogIcon
            Dim the_buttons As eTaskDialogButton
            Dim the_default_button As eTaskDialogButton

            Select Case micona

                Case MsgBoxStyle.Critical
                    the_icon = CType(18, eTaskDialogIcon)

                Case MsgBoxStyle.Exclamation
                    the_icon = CType(7, eTaskDialogIcon)

                Case MsgBoxStyle.Information
                    the_icon = CType(11, eTaskDialogIcon)

                Case MsgBoxStyle.Question
                    the_icon = CType(0, eTaskDialogIcon)
            End Select

            If (buttons = MsgBoxStyle.OkOnly) Then
                the_buttons = the_buttons Or eTaskDialogButton.Ok
                the_default_button = eTaskDialogButton.Ok
            End If

            If (buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
                the_buttons = the_buttons Or eTaskDialogButton.Yes
                the_buttons = the_buttons Or eTaskDialogButton.No

                If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    the_default_button = eTaskDialogButton.No
                Else
                    the_default_button = eTaskDialogButton.Yes
                End If

            End If

            If (buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
                the_buttons = the_buttons Or eTaskDialogButton.Yes
                the_buttons = the_buttons Or eTaskDialogButton.No
                the_buttons = the_buttons Or eTaskDialogButton.Cancel

                If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    the_default_button = eTaskDialogButton.No
                ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                    the_default_button = eTaskDialogButton.Cancel
                Else
                    the_default_button = eTaskDialogButton.Yes
                End If

            End If

            Return New TaskDialogInfo(Title, the_icon, MessageContent, "", the_buttons, the_default_button)

        End Function

    End Class

#End Region
End Module

End Namespace
