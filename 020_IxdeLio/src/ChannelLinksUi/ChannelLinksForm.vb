' Lets the user relink the channel references stored across the active device's dataset tables to
' channels that exist in its Channels table. On load, Search_in_DeviceDataSet collects the
' existing channel names. Search_in_MemoryMap then scans every table except a few skipped ones for
' references in XA_ columns, *_ReferenceChannel columns and ReportStructure columns, and records
' through AddToMap where each address is used. The grid gets one row per referenced address, with
' a combo of existing channels, an orange cell when the address is not an existing channel, and a
' tooltip listing its uses. OK runs daTableTosTable, which walks the same tables and columns with
' the same rules, rewrites each reference whose row selects a different channel and flags the
' device as modified; a timer closes the form when a shared close request is raised.
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorHost
Imports WindowMessages
Imports DorroLio
Imports IxdeLio.Generico
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports IxneLor.FormAndControlModule

Namespace ChannelLinksUi
Partial Friend Class ChannelLinksForm
    Inherits System.Windows.Forms.Form

    'gestione visibile
    Dim FirstVisibleTime As Boolean
    ''' <summary>
    ''' Names of the channels defined in the Channels table, as FactoryName or as "*" plus TabAdr;
    ''' every combo in the grid is filled from these.
    ''' </summary>
    Dim channel_list As HashSet(Of String)
    ''' <summary>
    ''' Channel addresses referenced from the other tables; one grid row is built per entry, in
    ''' sorted order.
    ''' </summary>
    Dim tmp_map As HashSet(Of String)
    ''' <summary>
    ''' Maps each referenced address to the texts describing where it is used, one text per use.
    ''' Search_in_MemoryMap adds to map whenever it adds to tmp_map, so the tooltip lookup in
    ''' Form_Load finds an entry for every row.
    ''' </summary>
    Dim map As Dictionary(Of String, List(Of String))

    Sub New()
        MyBase.New()
        InitializeComponent()
        ' Stays False until Form_Load sets it, so Form_VisibleChanged restores the saved position
        ' only after the form has loaded.
        FirstVisibleTime = False
    End Sub

    ''' <summary>
    ''' Closes without calling daTableTosTable, so none of the grid's selections reach the dataset;
    ''' Escape in Form_KeyDown does the same.
    ''' </summary>
    Private Sub cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancel.Click
        Me.Close()
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' The three collections are rebuilt on every load and filled before any row is added, because
    ''' each row's combo needs the full channel list and each row's tooltip needs map.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FirstVisibleTime = True
        'leggo i canali insieme ai commenti (per riferimento )
        channel_list = New HashSet(Of String)

        tmp_map = New HashSet(Of String)

        map = New Dictionary(Of String, List(Of String))


        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, Me.Name, True)


        Search_in_DeviceDataSet(channel_list)

        ' Sorted copy of the existing channel names; each combo lists them in this order after
        ' "_NOCHANGE".
        Dim lista As String() = channel_list.ToArray()
        Array.Sort(lista)
        Dim l As List(Of String) = lista.ToList

        ' Fills tmp_map with the referenced addresses and map with their uses; sorting makes the
        ' rows appear in alphabetical order of address.
        Search_in_MemoryMap(tmp_map, map)
        Dim lista_map As String() = tmp_map.ToArray()
        Array.Sort(lista_map)
        Dim l_map As List(Of String) = lista_map.ToList

        ' Same color that the branch below gives to cells whose referenced channel exists.
        ChannelExistsIcon.BackColor = MappaCollegamentiCanali.DefaultCellStyle.BackColor
        MappaCollegamentiCanali.Rows.Clear()
        ' Column 0 holds the referenced address and column 1 the channel to relink it to; both
        ' header texts come from localized menu entries.
        MappaCollegamentiCanali.Columns(0).HeaderText = VoceDiDatabaseMenu(SharedVars, Me.Name, "CURRENTCHANNEL", Nothing)
        MappaCollegamentiCanali.Columns(1).HeaderText = VoceDiDatabaseMenu(SharedVars, Me.Name, "NEWCHANNEL", Nothing)

        For i As Integer = 0 To l_map.Count - 1
            MappaCollegamentiCanali.Rows.Add()
            ' Each row gets its own combo cell, with "_NOCHANGE" as item 0 followed by every
            ' existing channel.
            Dim ComboBox As DataGridViewComboBoxCell = New DataGridViewComboBoxCell
            ComboBox.Items.Add("_NOCHANGE")
            For j As Integer = 0 To l.Count - 1

                ComboBox.Items.Add(StringaNonNull(lista(j)))
            Next
            MappaCollegamentiCanali.Rows(MappaCollegamentiCanali.Rows.Count - 1).Cells(1) = ComboBox

            'paint color if cell async
            If l.Contains(l_map(i)) Then
                MappaCollegamentiCanali.Rows(MappaCollegamentiCanali.Rows.Count - 1).Cells(0).Value = l_map(i)
                MappaCollegamentiCanali.Rows(MappaCollegamentiCanali.Rows.Count - 1).Cells(0).Style.BackColor = MappaCollegamentiCanali.DefaultCellStyle.BackColor
            Else
                ' Reached when the address has no exact, case-sensitive match among the existing
                ' channels, for example "*12" referenced while the Channels table only yields
                ' "*10" and "*11"; the address is still shown, on an orange cell.
                MappaCollegamentiCanali.Rows(MappaCollegamentiCanali.Rows.Count - 1).Cells(0).Value = l_map(i)
                MappaCollegamentiCanali.Rows(MappaCollegamentiCanali.Rows.Count - 1).Cells(0).Style.BackColor = Color.Orange
            End If
            ' The tooltip lists every recorded use of the address, one per line, for example
            ' "Speed, 2, Pump" above "Data logger".
            MappaCollegamentiCanali.Rows(MappaCollegamentiCanali.Rows.Count - 1).Cells(0).ToolTipText = String.Join(Environment.NewLine, map(l_map(i)))

            ' Defaults to "_NOCHANGE", then switches to the item equal to the address. An existing
            ' channel therefore starts selected as itself and a missing one as "_NOCHANGE"; in
            ' both cases daTableTosTable leaves the reference alone unless the user picks another
            ' item.
            ComboBox.Value = ComboBox.Items(0).ToString
            For ii As Integer = 0 To ComboBox.Items.Count - 1
                If ComboBox.Items(ii).ToString = l_map(i) Then
                    ComboBox.Value = ComboBox.Items(ii).ToString
                    Exit For
                End If
            Next
        Next
        ' Colors the row headers for these starting selections; rows of missing channels start
        ' red, because "_NOCHANGE" differs from the address.
        RefreshRowColors()
        ' Started only after the grid is filled; each tick checks for a shared close request.
        MainTimerAsTimersTimer.Enabled = True

        ' Removed again in Form_FormClosing. SystemEvents is static, so a handler left attached
        ' would keep this form referenced after it closes.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
    End Sub

    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, e As Microsoft.Win32.PowerModeChangedEventArgs)
        ' On resume the timer is stopped and started again, which restarts its interval.
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            MainTimerAsTimersTimer.Stop()
            MainTimerAsTimersTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Sets each row header from a comparison of the selection with the address. It is red when
    ''' they differ even ignoring case, gray when they differ only in case, and the grid background
    ''' when they are identical. For example "*5" against "_NOCHANGE" is red, and "pump" against
    ''' "PUMP" is gray.
    ''' </summary>
    Public Sub RefreshRowColors()
        For i As Integer = 0 To MappaCollegamentiCanali.Rows.Count - 1
            If Not UCase(MappaCollegamentiCanali.Rows(i).Cells(1).Value) = UCase(MappaCollegamentiCanali.Rows(i).Cells(0).Value) Then
                MappaCollegamentiCanali.Rows(i).HeaderCell.Style.BackColor = Color.Red
            Else
                If Not CStr(MappaCollegamentiCanali.Rows(i).Cells(1).Value) = CStr(MappaCollegamentiCanali.Rows(i).Cells(0).Value) Then
                    MappaCollegamentiCanali.Rows(i).HeaderCell.Style.BackColor = GetNETColorFromInt(RGB(200, 200, 200))
                Else
                    MappaCollegamentiCanali.Rows(i).HeaderCell.Style.BackColor = MappaCollegamentiCanali.BackColor
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the selections into the dataset before closing; Cancel and Escape skip this step.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        daTableTosTable()
        Me.Close()
    End Sub

    Private Sub MappaCollegamentiCanali_DragDrop(sender As Object, e As DragEventArgs) Handles MappaCollegamentiCanali.DragDrop
        ' Mostra il testo
        Dim point As System.Drawing.Point = MappaCollegamentiCanali.PointToClient(New System.Drawing.Point(e.X, e.Y))
        ' Turns the drop point into the row under it, taking scrolling into account. A drop
        ' outside any row, or of text that is not one of that row's items, is ignored.
        Dim i As Integer = MappaCollegamentiCanali.HitTest(point.X, point.Y).RowIndex
        ' HitTest gives a negative row index for a point outside any row.
        If i < 0 Then Exit Sub
        ' Form_DragEnter allows the drop only when text data is present.
        Dim Testo As String = e.Data.GetData(DataFormats.Text).ToString()
        Dim Cella As DataGridViewComboBoxCell = TryCast(MappaCollegamentiCanali.Rows(i).Cells(1), DataGridViewComboBoxCell)
        ' A combo cell accepts only text that is one of its items; a cell of any other kind takes
        ' any text.
        If Cella Is Nothing OrElse Cella.Items.Contains(Testo) Then MappaCollegamentiCanali.Rows(i).Cells(1).Value = Testo
    End Sub


    ''' <summary>
    ''' Only text can be dropped here; any other data gets no drop effect.
    ''' </summary>
    Private Sub MappaCollegamentiCanali_DragEnter(sender As Object, e As DragEventArgs) Handles MappaCollegamentiCanali.DragEnter
        ' Verifica se il controllo drag sul controllo accetta il testo caricato
        If (e.Data.GetDataPresent(DataFormats.Text)) Then
            ' Permette il drop
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub


    ''' <summary>
    ''' Existing channels are named by FactoryName when the device is ElfOriented, otherwise by "*"
    ''' plus TabAdr, so TabAdr 12 becomes "*12". Numeric references get the same "*" form in
    ''' Search_in_MemoryMap, so the two can match.
    ''' </summary>
    Private Sub Search_in_DeviceDataSet(ByRef channel_list As HashSet(Of String))
        Dim dt As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
        For Each dr As DataRow In dt.Rows
            Dim FactoryName As String
            If ActiveDevice.CurrentDevice.ElfOriented Then
                FactoryName = dr("FactoryName")
            Else
                FactoryName = "*" & CStr(dr("TabAdr"))
            End If
            channel_list.Add(FactoryName)
        Next
    End Sub
    ''' <summary>
    ''' Collects referenced addresses into channel_list and records each use in map. daTableTosTable
    ''' repeats the same table filter and column rules, so a change made here needs the same change
    ''' there, or rows would show references that are never rewritten.
    ''' </summary>
    Private Sub Search_in_MemoryMap(ByRef channel_list As HashSet(Of String), ByRef map As Dictionary(Of String, List(Of String)))
        'la subroutine deve leggere
        'l'indirizzo legale di ogni colomna che ha sotto una stringa del genere XA_ 
        'la presenza delle stringhe XA_ formularDiagnosis ha già imposto che il nome delle colonne contenenti reference debba essere del tipo *_ReferenceChannel

        For Each dt As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            ' Tables named here are never scanned, so references inside them get no row and are
            ' never rewritten.
            Select Case dt.TableName
                Case "TabCounterReset"
                    Continue For
                Case "TabCan", "Reset", "TabEngineOnOff"
                    Continue For

                Case "MemoryMap"
                    Continue For
                Case Else
            End Select


            For Each dc As DataColumn In dt.Columns
                ' Each XA_ cell is resolved through IndirizzoLegale. A row counts only when the
                ' resolved address is non-empty and either starts with "*" or passes
                ' MatchesTranslatedName.
                If dc.ColumnName.StartsWith("XA_") Then

                    For Each riga As DataRow In dt.Rows
                        Dim s1 As String = riga(dc.ColumnName)
                        Dim ChannelAddress As String = ""
                        ' ChannelAddress starts empty, and rows where it is still empty after this
                        ' call are skipped.
                        Dim a As Boolean = ActiveDevice.CurrentDevice.IndirizzoLegale(s1, False, True, False, True, True, ChannelAddress)
                        If ChannelAddress = "" Then Continue For
                        If ChannelAddress.StartsWith("*") Or CalibrationImporter.MatchesTranslatedName(ChannelAddress) Then
                            channel_list.Add(ChannelAddress)
                            Dim InstanceID = ""
                            ' An instance ID is added only when the table has an ID column and
                            ' more than one row, so a use in a single-row table shows just its
                            ' location.
                            If dt.Columns.Contains("ID") And dt.Rows.Count > 1 Then InstanceID = riga("ID")
                            Dim structdesc As String = ""
                            Dim DescLname As String
                            ' Picks the description column by the selected language number, so
                            ' language 2 reads "DescL2"; Trim removes the leading space that Str
                            ' puts before a positive number.
                            DescLname = "DescL" & Trim(Str(SharedVars.extern_Selected_Language))
                            If dt.Columns.Contains(DescLname) Then
                                structdesc = riga(DescLname)
                            End If
                            AddToMap(map, ChannelAddress, dt.TableName, InstanceID, structdesc)
                        End If
                    Next
                ElseIf dc.ColumnName.EndsWith("_ReferenceChannel") Then
                    ' A reference cell holds either a bare number or a name. A number gets the "*"
                    ' prefix so it matches the names from Search_in_DeviceDataSet, e.g. "12"
                    ' becomes "*12". A name is listed only when MatchesTranslatedName passes;
                    ' other values are still recorded in map but get no row.
                    For Each riga As DataRow In dt.Rows
                        Dim CurrentChannelAddress As String = riga(dc.ColumnName)
                        If CurrentChannelAddress = "" Then Continue For
                        If IsNumeric(CurrentChannelAddress) Then
                            CurrentChannelAddress = "*" & CurrentChannelAddress
                            channel_list.Add(CurrentChannelAddress)
                        ElseIf CalibrationImporter.MatchesTranslatedName(CurrentChannelAddress) Then
                            channel_list.Add(CurrentChannelAddress)
                        End If
                        ' The use text takes the row's FactoryName and the sibling label column,
                        ' so Pump_ReferenceChannel reads Pump_Label.
                        Dim structdesc As String = ""
                        If dt.Columns.Contains("FactoryName") Then
                            structdesc = riga("FactoryName")
                        End If

                        Dim DescLname As String = dc.ColumnName.Replace("_ReferenceChannel", "_Label")
                        Dim desc As String = ""
                        If dt.Columns.Contains(DescLname) Then
                            desc = riga(DescLname)
                        End If
                        AddToMap(map, CurrentChannelAddress, dt.TableName, structdesc, desc)
                    Next
                ElseIf dc.ColumnName = "ReportStructure" Then
                    ' ReportStructure is comma-separated: token 0 is skipped, and each later token
                    ' gives the text between "v(" and ")" as a channel address. For example
                    ' "Title,v(*3) x,v(*4)" yields "*3" and "*4", while a value with fewer than
                    ' two tokens yields nothing.
                    For Each riga As DataRow In dt.Rows
                        Dim s As String = riga(dc.ColumnName)
                        Dim CurrentChannelAddress As String

                        Dim ReportStructureTokens() = Split(s, ",")
                        If ReportStructureTokens.Length >= 2 Then
                            Dim tokens(ReportStructureTokens.Length - 2) As String
                            Dim tmpstruct(ReportStructureTokens.Length - 2) As String
                            Dim pre(ReportStructureTokens.Length - 2) As String
                            Dim post(ReportStructureTokens.Length - 2) As String
                            '################estraggo con il mid lo contenuto della struttura v() in CurrentChannelAddress e salvo l'address legat in SingleChannelAddress########################
                            For instanceid As Integer = 1 To UBound(ReportStructureTokens)
                                Dim CurrentToken As String = ReportStructureTokens(instanceid)
                                Dim SingleChannelAddress As String = ""
                                tokens(instanceid - 1) = CurrentToken

                                EstrapolaStringaFraDelimitatori(1, CurrentToken, "v(", ")", SingleChannelAddress, 0, 0, StringComparison.OrdinalIgnoreCase)
                                If Not SingleChannelAddress = "" Then
                                    channel_list.Add(SingleChannelAddress)

                                    AddToMap(map, SingleChannelAddress, dt.TableName, "", "")
                                End If
                            Next
                        End If

                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Appends one use text, made of the location plus the instance and description when they are
    ''' non-empty, to the address's list, and creates the list on first use. Table
    ''' "CalibrationSpeed" with instance "2" and description "Pump" gives "Speed, 2, Pump". Repeated
    ''' uses are all kept.
    ''' </summary>
    Private Sub AddToMap(ByRef map As Dictionary(Of String, List(Of String)), ByVal ChannelAddress As String,
                         ByVal table As String, ByVal instancename As String, ByVal longdesc As String)
        Dim maprow1cai As New List(Of String)
        If map.ContainsKey(ChannelAddress) Then
            maprow1cai = map(ChannelAddress)
        End If
        Dim actualloc As String = FindLocationFromTable(table)
        If Not instancename = "" Then actualloc = actualloc & ", " & instancename
        If Not longdesc = "" Then actualloc = actualloc & ", " & longdesc
        maprow1cai.Add(actualloc)
        If map.ContainsKey(ChannelAddress) Then
            map(ChannelAddress) = maprow1cai
        Else

            map.Add(ChannelAddress, maprow1cai)
        End If
    End Sub

    ''' <summary>
    ''' Gives fixed location names to four tables. Any other name starting with "Calibration" loses
    ''' every occurrence of that word, e.g. "CalibrationSpeed" becomes "Speed", and the remaining
    ''' names are returned unchanged. "CalibrationTypes" is matched first, so it becomes
    ''' "Descriptor".
    ''' </summary>
    Private Function FindLocationFromTable(ByVal source As String) As String
        Select Case source
            Case "CalibrationTypes"
                Return "Descriptor"
            Case "DeviceInformation"
                Return "Device information"
            Case "TabDownloadAddresses"
                Return "Memory area download"

            Case "TabDatalogger"
                Return "Data logger"
            Case Else
                If source.StartsWith("Calibration") Then
                    Return source.Replace("Calibration", "")
                Else
                    Return source
                End If
        End Select
    End Function

    ''' <summary>
    ''' Builds rename_map from the grid; its keys are unique because the rows come from a HashSet.
    ''' It then walks the tables with the same filter and column rules as Search_in_MemoryMap. A
    ''' reference is rewritten only when its address has a row whose selection is neither
    ''' "_NOCHANGE" nor the address itself.
    ''' </summary>
    Private Sub daTableTosTable()
        Dim rename_map As Dictionary(Of String, String) = New Dictionary(Of String, String)
        For riga As Integer = 0 To MappaCollegamentiCanali.Rows.Count - 1
            rename_map.Add(MappaCollegamentiCanali.Rows(riga).Cells(0).Value, MappaCollegamentiCanali.Rows(riga).Cells(1).Value)
        Next

        For Each dt As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            Select Case dt.TableName
                Case "TabCounterReset"
                    Continue For
                Case "TabCan", "Reset", "TabEngineOnOff"
                    Continue For
                Case "MemoryMap"
                    Continue For
                Case Else
            End Select
            For Each dc As DataColumn In dt.Columns
                If dc.ColumnName.StartsWith("XA_") Then
                    For Each riga As DataRow In dt.Rows
                        Dim s1 As String = riga(dc.ColumnName)
                        Dim ChannelAddress As String = ""
                        Dim a As Boolean = ActiveDevice.CurrentDevice.IndirizzoLegale(s1, False, True, False, True, True, ChannelAddress)
                        If ChannelAddress = "" Then Continue For
                        If ChannelAddress.StartsWith("*") Or CalibrationImporter.MatchesTranslatedName(ChannelAddress) Then
                            Dim old As String = riga(dc.ColumnName)
                            Dim new_ As String = old
                            Dim key As String = ChannelAddress
                            ' Replace works on the raw cell text, so the cell changes only where
                            ' the resolved address appears in it literally. Selecting "*9" for
                            ' "*5" turns a cell holding "*5" into "*9"; otherwise new_ equals old
                            ' and nothing is flagged.
                            If rename_map.ContainsKey(key) And Not key = rename_map(key) And Not rename_map(key) = "_NOCHANGE" Then
                                new_ = new_.Replace(key, rename_map(key))
                            End If
                            ' The device flags and the modification text are updated only when the
                            ' cell text actually changed, one line per changed cell.
                            If Not new_ = old Then
                                riga(dc.ColumnName) = new_
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                                ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string + vbCrLf + dt.TableName + "  modified " + dt.TableName
                            End If
                        End If
                    Next
                ElseIf dc.ColumnName.EndsWith("_ReferenceChannel") Then
                    For Each riga As DataRow In dt.Rows
                        Dim CurrentChannelAddress As String = riga(dc.ColumnName)
                        If CurrentChannelAddress = "" Then Continue For
                        Dim old As String = riga(dc.ColumnName)
                        Dim new_ As String = old
                        If IsNumeric(CurrentChannelAddress) Then
                            ' Numeric references are looked up in "*" form but written back
                            ' without the "*". Cell "12" with "*15" selected for "*12" becomes
                            ' "15"; with a named channel "Pump" selected it becomes "Pump".
                            Dim key As String = "*" & CurrentChannelAddress
                            If rename_map.ContainsKey(key) And Not key = rename_map(key) And Not rename_map(key) = "_NOCHANGE" Then
                                new_ = new_.Replace(CurrentChannelAddress, rename_map(key).Replace("*", ""))
                            End If
                        ElseIf CalibrationImporter.MatchesTranslatedName(CurrentChannelAddress) Then
                            Dim key As String = CurrentChannelAddress
                            If rename_map.ContainsKey(key) And Not key = rename_map(key) And Not rename_map(key) = "_NOCHANGE" Then
                                new_ = new_.Replace(CurrentChannelAddress, rename_map(key))
                            End If
                        End If
                        If Not new_ = old Then
                            riga(dc.ColumnName) = new_
                            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                            ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string + vbCrLf + dt.TableName + "  modified " + dt.TableName
                        End If
                    Next
                ElseIf dc.ColumnName = "ReportStructure" Then

                    For Each riga As DataRow In dt.Rows
                        Dim s As String = riga(dc.ColumnName)
                        Dim snew As String = s
                        Dim CurrentChannelAddress As String

                        Dim ReportStructureTokens() = Split(s, ",")
                        If ReportStructureTokens.Length >= 2 Then
                            Dim tokens(ReportStructureTokens.Length - 2) As String
                            Dim tmpstruct(ReportStructureTokens.Length - 2) As String
                            Dim pre(ReportStructureTokens.Length - 2) As String
                            Dim post(ReportStructureTokens.Length - 2) As String
                            '################estraggo con il mid lo contenuto della struttura v() in CurrentChannelAddress e salvo l'address legat in SingleChannelAddress########################
                            For instanceid As Integer = 1 To UBound(ReportStructureTokens)
                                Dim CurrentToken As String = ReportStructureTokens(instanceid)
                                Dim SingleChannelAddress As String = ""
                                tokens(instanceid - 1) = CurrentToken

                                ' Same extraction as in Search_in_MemoryMap, so the keys found
                                ' here match the grid's rows.
                                EstrapolaStringaFraDelimitatori(1, CurrentToken, "v(", ")", SingleChannelAddress, 0, 0, StringComparison.OrdinalIgnoreCase)
                                If Not SingleChannelAddress = "" Then
                                    Dim key As String = SingleChannelAddress
                                    If rename_map.ContainsKey(key) And Not key = rename_map(key) And Not rename_map(key) = "_NOCHANGE" Then
                                        ' Each token rewrites only its own v(...) part, so several
                                        ' channels in one structure are all rewritten.
                                        Dim pos As Integer = CurrentToken.IndexOf("v(" & key & ")", StringComparison.OrdinalIgnoreCase)
                                        ' Keeps "v(", inserts the new name and keeps everything
                                        ' after the old name. Token "v(*3) x" with "*7" selected
                                        ' for "*3" has pos 0 and becomes "v(*7) x".
                                        If pos >= 0 Then tokens(instanceid - 1) = CurrentToken.Substring(0, pos + 2) & rename_map(key) & CurrentToken.Substring(pos + 2 + key.Length)
                                    End If
                                End If
                            Next
                            ' Splitting on commas and joining again restores the original string,
                            ' so snew equals s and the row is left untouched when no token was
                            ' renamed.
                            snew = ReportStructureTokens(0) & "," & String.Join(",", tokens)
                        End If
                        If Not snew = s Then
                            riga(dc.ColumnName) = snew
                            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                            ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string + vbCrLf + dt.TableName + "  modified " + dt.TableName
                        End If
                    Next
                End If
            Next
        Next
        ' Runs after every table has been walked, whether or not anything changed. The data logger
        ' fields are refilled from the first control of its panel when that panel exists, and then
        ' AddDeviceInfoTab is called.
        If Not EditorStartup.CurrentDescriptor.DataLoggerPanel Is Nothing Then
            CalibrationImporter.FillDataLoggerFields(EditorStartup.CurrentDescriptor.DataLoggerPanel.Controls(0))
        End If
        CalibrationImporter.AddDeviceInfoTab()
    End Sub

    ''' <summary>
    ''' When the shared close flag is set the form closes itself; an exception is logged instead of
    ''' being raised from the tick.
    ''' </summary>
    Private Sub MainTimerAsTimersTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTimerAsTimersTimer.Tick
        Try
            If WindowMessaging.WindowMessageStateModule._closeRequested Then
                Me.Close()
            End If
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Stops the polling and detaches the static PowerModeChanged handler attached in Form_Load.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        MainTimerAsTimersTimer.Stop()
        RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
    End Sub

    ''' <summary>
    ''' Runs only on the first time the form becomes visible after loading: it restores the saved
    ''' position and size, then copies the window state of SharedVars.CurrentForm.
    ''' </summary>
    Private Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Visible Then
            If FirstVisibleTime Then
                FirstVisibleTime = False
                ReloadFormPositionSizeState(Me)
                Me.WindowState = SharedVars.CurrentForm.WindowState
            End If
        End If
    End Sub

End Class
End Namespace
