' Reads calibration bytes from a device through ReadCalibrationByte and builds the DevComponents
' AdvTree grid that shows the calibration objects of a group. The module-level fields hold shared
' editor state, such as column titles, layout and sort settings loaded from device settings and
' the NodesVisible flag. LoadEditorSettings runs first and fills the titles that BuildNodeColumns
' uses for its seven column headers. BuildNodeColumns either creates a child "complete list" node
' or uses the group node itself. PopulateTreeNodes then creates one row node per matching object,
' and InitNodeCells gives each row seven cells in the same order as those headers.
Imports TorriRix.ModbusModule
Imports System.Runtime.InteropServices
Imports System.Math
Imports Nevron
Imports Nevron.Chart
Imports LandaVik
Imports LandaVik.LorneNex
Imports ECTCommLibrary.CommTypeModule
Imports LandaVik.DelegatesModule
Imports DevComponents.DotNetBar
Imports GallaNor
Imports App.Data
Imports App.State
Imports App.Menus
Imports DeviceHelpers
Imports Calibration.Conversion
Imports CalibrationEditorCore
Imports CalibrationTreeView

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    Public ItemFlags(1) As Boolean
    Public EditPointEnabled As Boolean = False
    ''' <summary>
    ''' Read by BuildNodeColumns as the visibility of a newly created binder node. PopulateTreeNodes
    ''' also checks it and leaves a GRUPPO node empty when it is False.
    ''' </summary>
    Public NodesVisible As Boolean = True
    ''' <summary>
    ''' These titles are filled by LoadEditorSettings and used as header texts in BuildNodeColumns,
    ''' so LoadEditorSettings must run first or the headers get no text.
    ''' </summary>
    Public DescColumnTitle As String
    Public NotesColumnTitle As String
    Public ValueColumnTitle As String
    Public UnitColumnTitle As String
    Public DisplayIdColumnTitle As String
    ''' <summary>
    ''' These values are loaded from the "Editor" section of the device settings; SortMode and
    ''' SortedColumn are stored per device.
    ''' </summary>
    Public ColumnsResizeMode As Integer
    Public ColumnsVisibility As Integer
    Public GrowAndShrinkTree As Integer
    Public SortMode As System.Windows.Forms.SortOrder
    Public SortedColumn As Integer
    Public ShowGridLines As Integer
    Public CalibrationMaxValue As Integer = 1
    Public AllowSorting As Boolean
    Public AllowResizing As Boolean
    Public CanCopyBlock As Boolean
    Public AutoExpand As Boolean
    Public IsDirty As Boolean
    Public HasCustomColumns As Boolean
    Public SelectedNodeKey As String
    Public LastFilterText As String
    Public CanExportPrimaryRows As Boolean
    Public CanExportPrimaryColumns As Boolean
    Public CanExportSecondary As Boolean
    Public ExpandOnLoad As Boolean
    Public ColumnCount As Integer
    ''' <summary>
    ''' VB array bounds are inclusive, so this array has four elements (0 to 3) and ItemFlags has
    ''' two.
    ''' </summary>
    Public ColumnFlags(3) As Boolean
    Public GroupIds As New List(Of Integer)
    Public SelectedKeys As New List(Of String)
    Public ShowHiddenItems As Boolean
    Public FirstVisibleIndex As Integer
    Public LastVisibleIndex As Integer
    Public PendingCount As Integer
    Public SelectedCount As Integer
    Public IsLoaded As Boolean
    Public IsDownloadInProgress As Boolean
    Public IsRefreshing As Boolean

#Region "function"


    ''' <summary>
    ''' Reads n_variabili consecutive bytes starting at rObj.byte_inizio.QByte into DEST(0) to
    ''' DEST(n_variabili - 1), so DEST must have at least that many elements. It stops at the first
    ''' failed read and returns False, leaving the earlier entries written and GiaLetto unchanged.
    ''' </summary>
    Function LEGGI_NUMERO_VARIABILI_Char_Normal(ByVal ID_Device As Integer, ByRef rObj As OggettoDescrittoreClassFromDatabase, _
                                                     ByRef DEST() As Short, ByVal IDVAR As String, _
                                                     ByVal REGADD As ULong, ByVal n_variabili As Integer, _
                                                     ByVal IsCalibration As Boolean, ByRef bytes_cal() As Byte) As Boolean

        Dim j, ris As Integer
        Dim ReadedCorrectly As Boolean

        ' If n_variabili is 0 the loop does not run, and the function still returns True and sets
        ' GiaLetto.
        For j = 0 To CShort(n_variabili - 1)
            ris = ReadCalibrationByte(CalibrationSession.IsOnline, ID_Device, IDVAR, REGADD, rObj.byte_inizio.QByte + j, rObj.GiaLetto, IsCalibration, ReadedCorrectly, bytes_cal)

            If ReadedCorrectly = False Then
                Return False
            End If

            DEST(j) = ris
        Next
        ' GiaLetto is set only after every byte has been read successfully.
        rObj.GiaLetto = True
        Return True
    End Function

    ''' <summary>
    ''' Read the value of a variable formed by 4 bytes
    ''' </summary>
    ''' <param name="ID_Device">Device identifier</param>
    ''' <param name="rObj">Descriptor of the 4 bytes</param>
    ''' <param name="byte_inizio">First byte where the variable is written on the device.</param>
    ''' <param name="IDVAR">Identifier</param>
    ''' <param name="DEST">Output value calculated from the bytes read</param>
    ''' <param name="IsCalibration">Indicates if it is a calibration reading</param>
    ''' <returns>True if operation finished correctly</returns>
    Function ReadValueFromBytes(ByVal ID_Device As Integer, ByRef rObj As OggettoDescrittoreClassFromDatabase, ByVal byte_inizio As Integer, _
                                                    ByVal IDVAR As String, ByVal REGADD As ULong, ByRef DEST As ULong, ByVal IsCalibration As Boolean) As Boolean
        Dim bytes_cal(3) As Byte
        Dim i, j, n_variabili As Integer
        Dim ris As Short
        Dim ReadedCorrectly As Boolean
        Dim first, final, incr As Integer

        ' bytes_cal has four slots, so the byte count used here must stay within 0 to 3 as loop
        ' indices.
        n_variabili = LimitaIntegerA(4, rObj.BytesSingolaVar)

        ' The loop range picks the destination slot for each byte read. Example with two bytes: if
        ' LSBMSB is True, the byte at byte_inizio goes to slot 0 and the next byte to slot 1.
        ' Otherwise i runs 1 then 0, so the byte at byte_inizio lands in slot 1 and the next byte
        ' in slot 0.
        If n_variabili = 1 Then
            first = 0
            final = 0
            incr = 1
        Else
            If ApplicationState.Calibrations(ID_Device).ECTCommObj.DevIDVAR(IDVAR).LSBMSB Then
                first = 0
                final = n_variabili - 1
                incr = 1
            Else
                first = n_variabili - 1
                final = 0
                incr = -1
            End If
        End If

        ' Slots that are not filled when there are fewer than four bytes stay zero, so
        ' CalcolavaloreDaArray sees zeros there.
        Array.Clear(bytes_cal, 0, bytes_cal.Length)
        ' j counts the device offset from 0 upward on its own, so device bytes are always read in
        ' ascending address order while i only chooses where each one is stored.
        j = -1
        For i = first To final Step incr
            j = j + 1
            ' Bytes come from the device's Calibration_0based_Array; rObj.GiaLetto is passed in
            ' but is not updated by this function.
            ris = ReadCalibrationByte(CalibrationSession.IsOnline, ID_Device, IDVAR, REGADD, byte_inizio + j, rObj.GiaLetto, IsCalibration, ReadedCorrectly, ApplicationState.Calibrations(ID_Device).Calibration_0based_Array)

            If ReadedCorrectly = False Then
                ' DEST keeps its previous value when any byte fails.
                Return False
            End If

            bytes_cal(i) = ris
        Next i

        ' DEST is assigned only after all bytes have been read without error.
        DEST = CalcolavaloreDaArray(bytes_cal) 'caclcola valore

        Return True
    End Function


    ''' <summary>
    ''' Reads n_var bytes from byte_inizio into a buffer and converts them with STRING_FROM_BUFFER,
    ''' passing flip and reorder on to ReadCalibrationByte. value_debug records every value read,
    ''' including the one that failed, so it stays filled even when the function returns False with
    ''' an empty DEST.
    ''' </summary>
    Function ReadBufferAsText(ByVal ID_Device As Integer, ByVal byte_inizio As Long, ByVal n_var As Long, ByVal IDVAR As String, ByVal REGADD As ULong _
                                , ByRef DEST As String, ByRef value_debug As String, ByVal flip As Boolean, ByVal reorder As Boolean) As Boolean

        ' Both outputs are reset first, so the caller never sees values left over from an earlier
        ' call, even after an early failure.
        value_debug = ""
        DEST = ""

        Dim i As Long
        Dim ris As Integer
        ' With n_var = 0 this declares a zero-length array, the loop does not run, and DEST is the
        ' conversion of an empty buffer.
        Dim buffer(n_var - 1) As Byte
        Dim ReadedCorrectly As Boolean

        For i = byte_inizio To byte_inizio + n_var - 1
            ris = ReadCalibrationByte(CalibrationSession.IsOnline, ID_Device, IDVAR, REGADD, i, flip, reorder, ReadedCorrectly, ApplicationState.Calibrations(ID_Device).Calibration_0based_Array)

            ' Values are joined with "; ", for example bytes 65 then 66 give "65; 66".
            If value_debug <> "" Then
                value_debug = value_debug + "; "
            End If
            value_debug = value_debug + ris.ToString

            If ReadedCorrectly = False Then
                DEST = ""
                Return False
            Else
                ' Turns the absolute address into a 0-based buffer index, for example byte_inizio
                ' = 10 and i = 12 store into buffer(2).
                buffer(i - byte_inizio) = ris
            End If
        Next

        DEST = STRING_FROM_BUFFER(buffer)

        Return True

    End Function
#End Region

#Region "internal move"


    ''' <summary>
    ''' Imposta alcuni settaggi grafici:
    ''' - crea le celle del node
    ''' - il testo del node
    ''' </summary>
    Sub InitNodeCells(ByVal objectIndex As Integer, ByRef rObj As OggettoDescrittoreClassFromDatabase, ByRef nodeBinder As DevComponents.AdvTree.Node, ByVal numero_variabile_in_oggetto As String _
                                , ByVal _val As String, ByVal c As System.Drawing.Color)
        ' A new Node already owns Cells(0). Six more cells are added, giving indices 1 to 6:
        ' cnotes, cvalue, cdata, cunit, cname, ccomparison. This order must match the header order
        ' in BuildNodeColumns and the column numbers stored in ComparisonModule.
        Dim cell As DevComponents.AdvTree.Cell

        nodeBinder.Cells(0).StyleNormal = New DevComponents.DotNetBar.ElementStyle
        nodeBinder.Cells(0).StyleNormal.TextColor = c
        nodeBinder.Cells(0).Name = "cdesc"
        cell = New DevComponents.AdvTree.Cell
        cell.StyleNormal = New DevComponents.DotNetBar.ElementStyle
        cell.StyleNormal.TextColor = c
        cell.Name = "cnotes"
        nodeBinder.Cells.Add(cell)

        cell = New DevComponents.AdvTree.Cell
        cell.StyleNormal = New DevComponents.DotNetBar.ElementStyle
        cell.StyleNormal.TextColor = c
        cell.Name = "cvalue"
        nodeBinder.Cells.Add(cell)

        cell = New DevComponents.AdvTree.Cell
        cell.StyleNormal = New DevComponents.DotNetBar.ElementStyle
        cell.StyleNormal.TextColor = c
        cell.Name = "cdata"
        nodeBinder.Cells.Add(cell)

        cell = New DevComponents.AdvTree.Cell
        cell.StyleNormal = New DevComponents.DotNetBar.ElementStyle
        cell.StyleNormal.TextColor = c
        cell.Name = "cunit"
        nodeBinder.Cells.Add(cell)

        cell = New DevComponents.AdvTree.Cell
        cell.StyleNormal = New DevComponents.DotNetBar.ElementStyle
        cell.StyleNormal.TextColor = c
        cell.Name = "cname"
        nodeBinder.Cells.Add(cell)

        cell = New DevComponents.AdvTree.Cell
        cell.StyleNormal = New DevComponents.DotNetBar.ElementStyle
        cell.StyleNormal.TextColor = c
        cell.Name = "ccomparison"
        nodeBinder.Cells.Add(cell)

        ' The text is the description for the current language (LanguageIndex + 1) plus the
        ' suffix. Semicolons become commas because the tree code joins paths and node text with
        ' ";" when building keys and Places entries.
        nodeBinder.Cells(0).Text = Replace(rObj.DescrizioneOggetto(ApplicationState.LanguageIndex + 1) & numero_variabile_in_oggetto, ";", ",") 'metto numero da 1 a num
        nodeBinder.Cells(1).Text = EllipsisIfNotEmpty(rObj.Notes)
        nodeBinder.Cells(2).Text = _val
        ' The hidden cdata cell stores the object index passed in, which PopulateTreeNodes sets to
        ' the OGGETTI_ARRAY position of the row.
        nodeBinder.Cells(3).Text = CStr(objectIndex).Trim
        nodeBinder.Cells(4).Text = Replace(rObj.Unita, ";", ",")
        nodeBinder.Cells(5).Text = Replace(rObj.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) & numero_variabile_in_oggetto, ";", ",") 'metto numero da 1 a num

        ' The comparison cell always starts empty.
        nodeBinder.Cells(6).Text = ""

    End Sub

    ''' <summary>
    ''' Column titles come from the localized menu texts. Each layout setting goes through Val, so
    ''' an empty or non-numeric stored value becomes 0, which for SortMode means SortOrder.None. The
    ''' sort keys carry the device id, so device 3 reads "SortMode3" and "SortedColumn3".
    ''' </summary>
    Public Sub LoadEditorSettings(ByVal IDDevice As Integer)

        DescColumnTitle = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_DESC", Nothing)
        NotesColumnTitle = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_NOTES", Nothing)
        ValueColumnTitle = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_VALUE", Nothing)
        UnitColumnTitle = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_UNIT", Nothing)
        DisplayIdColumnTitle = MenuTextHelper.GetMenuItemText("frmWinEditor", "COLUMN_O_DISPLAYID", Nothing)

        ColumnsResizeMode = CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSettingsKey, "Editor", "ColumnsResizeMode", False)))
        ColumnsVisibility = CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSettingsKey, "Editor", "ColumnsVisibility", False)))
        GrowAndShrinkTree = CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSettingsKey, "Editor", "GrowAndShrinkTree", False)))
        SortMode = CType(CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSettingsKey, "Editor", "SortMode" & CStr(IDDevice).Trim, False))), System.Windows.Forms.SortOrder)
        SortedColumn = CInt(Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DeviceSettingsKey, "Editor", "SortedColumn" & CStr(IDDevice).Trim, False)))

    End Sub

    ''' <summary>
    ''' With appendGroupNameInsideTheTree set, a new "complete list" child node becomes the binder.
    ''' Otherwise nodeGroup itself becomes the binder. In both cases the headers are rebuilt, and
    ''' key and nodeBinder are returned through ByRef.
    ''' </summary>
    Public Sub BuildNodeColumns(ByVal IDDevice As Integer, ByVal nodeGroup As DevComponents.AdvTree.Node, ByVal appendGroupNameInsideTheTree As Boolean, ByRef key As String, ByRef nodeBinder As DevComponents.AdvTree.Node)

        Dim cl As DevComponents.AdvTree.ColumnHeader
        Dim treeComparer As ComparisonSorter
        Dim revTreeComparer As ComparisonReverseSorter

        If appendGroupNameInsideTheTree Then
            nodeBinder = New DevComponents.AdvTree.Node(CStr(" " & MenuTextHelper.GetMenuItemText("frmWinEditor", "COMPLETELIST", Nothing)))
            nodeBinder.DataKey = nodeGroup.DataKey
            ' The tag is changed through a local copy and written back to DataKey, so the child
            ' keeps the group's tag data but is marked as GRUPPO.
            Dim tag As CalibrationTreeBuilder.NodeTag = nodeBinder.DataKey
            tag.Kind = CalibrationTreeBuilder.NodeKind.GRUPPO
            nodeBinder.DataKey = tag

            nodeBinder.Style = New DevComponents.DotNetBar.ElementStyle()
            nodeBinder.Style.Font = New System.Drawing.Font(nodeGroup.Style.Font.FontFamily, GetCustomFontSize(ApplicationState.CurrentFontSize))

            nodeBinder.Visible = NodesVisible

            nodeGroup.Nodes.Add(nodeBinder)
            ' The key is the group's FullPath, then ";", then the binder text, which begins with
            ' the space added above.
            key = nodeGroup.FullPath & ";" & nodeBinder.Text
        Else
            nodeBinder = nodeGroup
            key = nodeGroup.FullPath
        End If

        ' Clearing first means a repeated call does not add the seven headers a second time.
        nodeBinder.NodesColumns.Clear()
        cl = New DevComponents.AdvTree.ColumnHeader
        cl.Name = "cdesc"
        cl.Text = DescColumnTitle
        nodeBinder.NodesColumns.Add(cl)

        nodeBinder.NodesColumns("cdesc").Visible = True
        ' Each ComparisonModule index records a header's position in NodesColumns. These positions
        ' equal the cell indices set by InitNodeCells, so adding or reordering headers requires
        ' changing both places.
        ComparisonModule.DescriptionColumn = 0

        cl = New DevComponents.AdvTree.ColumnHeader
        cl.Name = "cnotes"
        cl.Text = NotesColumnTitle
        nodeBinder.NodesColumns.Add(cl)
        ' cnotes, cdata and ccomparison are created hidden. cdesc, cvalue, cunit and cname are
        ' shown.
        nodeBinder.NodesColumns("cnotes").Visible = False
        ComparisonModule.NotesColumn = 1

        cl = New DevComponents.AdvTree.ColumnHeader
        cl.Name = "cvalue"
        cl.Text = ValueColumnTitle
        nodeBinder.NodesColumns.Add(cl)
        nodeBinder.NodesColumns("cvalue").Visible = True
        ComparisonModule.SpareIndex4 = 2

        cl = New DevComponents.AdvTree.ColumnHeader
        cl.Name = "cdata"
        cl.Text = "cdata"
        nodeBinder.NodesColumns.Add(cl)
        nodeBinder.NodesColumns("cdata").Visible = False

        ComparisonModule.SpareIndex6 = 3

        cl = New DevComponents.AdvTree.ColumnHeader
        cl.Name = "cunit"
        cl.Text = UnitColumnTitle
        nodeBinder.NodesColumns.Add(cl)
        nodeBinder.NodesColumns("cunit").Visible = True

        ComparisonModule.SpareIndex5 = 4

        cl = New DevComponents.AdvTree.ColumnHeader
        cl.Name = "cname"
        cl.Text = DisplayIdColumnTitle
        nodeBinder.NodesColumns.Add(cl)
        nodeBinder.NodesColumns("cname").Visible = True

        ComparisonModule.IdentifierColumn = 5

        cl = New DevComponents.AdvTree.ColumnHeader
        cl.Name = "ccomparison"
        cl.Text = "!"
        nodeBinder.NodesColumns.Add(cl)
        nodeBinder.NodesColumns("ccomparison").Visible = False

        '' prepara il comparer per ordinare correttamente la colonna
        treeComparer = New ComparisonSorter
        revTreeComparer = New ComparisonReverseSorter

        ' Only the comparison column gets custom comparers, one for each sort direction.
        nodeBinder.NodesColumns("ccomparison").SortComparer = treeComparer
        nodeBinder.NodesColumns("ccomparison").SortComparerReverse = revTreeComparer

        ComparisonModule.ComparisonColumn = 6

        ' DisplayIndex changes only the on-screen order. cname is shown first although its cell
        ' index stays 5, so code that reads cells must keep using the ComparisonModule indices.
        nodeBinder.NodesColumns("cname").DisplayIndex = 0

        nodeBinder.NodesColumns("cdesc").DisplayIndex = 1

        nodeBinder.NodesColumns("cnotes").DisplayIndex = 2

        nodeBinder.NodesColumns("cvalue").DisplayIndex = 3
        nodeBinder.NodesColumns("cunit").DisplayIndex = 4

        nodeBinder.NodesColumns("cdata").DisplayIndex = 5

        nodeBinder.NodesColumns("ccomparison").DisplayIndex = 6
        nodeBinder.NodesColumns("ccomparison").Width.AutoSize = False
        ' Auto sizing is turned off so the comparison column keeps a fixed absolute width of 20.
        nodeBinder.NodesColumns("ccomparison").Width.Absolute = 20

        ' Removing the handler before adding it keeps a single subscription of this device's
        ' editor when BuildNodeColumns runs again on the same node.
        RemoveHandler nodeBinder.NodesColumns.SortCells, AddressOf ApplicationState.CalibrationEditors(IDDevice).Treenodecellsorted
        AddHandler nodeBinder.NodesColumns.SortCells, AddressOf ApplicationState.CalibrationEditors(IDDevice).Treenodecellsorted

    End Sub

    ''' <summary>
    ''' Makes two passes over the objects 1 to num_oggetti. The first pass counts matches to size
    ''' the array, and the second builds the nodes and returns how many were added. When id_gruppo
    ''' &gt; 0 an object must pass both HasMatchingPath and HasVisibleGroup. Otherwise only
    ''' HasVisibleGroup is checked.
    ''' </summary>
    Public Function PopulateTreeNodes(ByVal IDDevice As Integer, ByVal id_gruppo As Integer, ByVal parent_id As String, ByVal nodeGroup As DevComponents.AdvTree.Node) As Integer

        'svuoto
        nodeGroup.Nodes.Clear()

        ' The child nodes have already been cleared, so this early return of 0 leaves the group
        ' node empty.
        Dim bObj As CalibrationTreeBuilder.NodeTag = nodeGroup.DataKey
        'Se sono nella modalità per colonna non aggiungo il nuovo gruppo
        If (bObj.Kind = CalibrationTreeBuilder.NodeKind.GRUPPO) Then
            If (NodesVisible = False) Then
                'esco senza aggiungere il gruppo
                Return 0
            End If
        End If

        Dim Movements As String
        Dim num_variables_in_group, num_variables_in_object As Integer
        Dim id_gruppo_da_ECT As String
        Dim ris_Add_object_variables As Boolean

        Dim color_variable As System.Drawing.Color
        Dim color_background As System.Drawing.Color

        Dim _val As String
        Dim i As Integer

        Dim linear_array() As DevComponents.AdvTree.Node
        Dim b As CalibrationTreeBuilder.NodeTag
        Dim new_node As DevComponents.AdvTree.Node

        Movements = ""
        num_variables_in_group = 0

        id_gruppo_da_ECT = ApplicationState.Calibrations(IDDevice).GRUPPI_ARRAY(id_gruppo).ID_Db
        ' A missing database id becomes "" before it is passed to HasMatchingPath.
        If id_gruppo_da_ECT Is Nothing Then
            id_gruppo_da_ECT = ""
        End If

        Dim v_da_considerare As Integer
        v_da_considerare = 0
        ' Despite its name, the loop variable is the 1-based object index into OGGETTI_ARRAY.
        For num_variables_in_object = 1 To ApplicationState.Calibrations(IDDevice).num_oggetti
            'descrittore variabile da considerare
            If id_gruppo > 0 Then
                ris_Add_object_variables = ComparisonModule.HasMatchingPath(ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object).groupList, IDDevice, id_gruppo_da_ECT, id_gruppo)
                If ris_Add_object_variables = True Then
                    'Nel vettore dei gruppi ho già il fatto che la variabile mi serve
                    ris_Add_object_variables = HasVisibleGroup(IDDevice, ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object))
                End If
            Else
                ris_Add_object_variables = HasVisibleGroup(IDDevice, ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object))

            End If
            If ris_Add_object_variables = True Then
                v_da_considerare = v_da_considerare + 1

            End If
        Next

        i = 0

        'ALGORITMO DEL CALCOLO DEL SOTTO GRUPPO SUCCESSIVO
        If v_da_considerare > 0 Then

            ' ReDim gives v_da_considerare + 1 slots, for example 3 gives indices 0 to 3. The
            ' array is trimmed after the loop, because objects with an empty label are counted
            ' here but produce no node.
            ReDim linear_array(v_da_considerare)

            For num_variables_in_object = 1 To ApplicationState.Calibrations(IDDevice).num_oggetti
                'descrittore variabile da considerare
                If id_gruppo > 0 Then
                    ' This filter must stay the same as in the counting pass, or the array may be
                    ' too small for the nodes created.
                    ris_Add_object_variables = ComparisonModule.HasMatchingPath(ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object).groupList, IDDevice, id_gruppo_da_ECT, id_gruppo)
                    If ris_Add_object_variables = True Then
                        'Nel vettore dei gruppi ho già il fatto che la variabile mi serve
                        ris_Add_object_variables = HasVisibleGroup(IDDevice, ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object))
                    End If
                Else

                    ris_Add_object_variables = HasVisibleGroup(IDDevice, ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object))

                End If

                If ris_Add_object_variables = True Then


                    color_variable = System.Drawing.Color.Black
                    color_background = System.Drawing.Color.White 'background

                    'I need a red color 
                    If ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object).DaRiordinare Or ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object).DaRiassegnareInBpNascosti Then
                        color_variable = System.Drawing.Color.Red

                    End If
                    _val = GetObjectTypeLabel(IDDevice, num_variables_in_object)

                    If _val = "" Then
                        'se vuoto non creo alcun node
                    Else

                        num_variables_in_group = CShort(num_variables_in_group + 1)
                        ' i is both the number of nodes created so far and, minus one, the next
                        ' free slot in linear_array.
                        i = i + 1


                        new_node = New DevComponents.AdvTree.Node
                        new_node.Style = New DevComponents.DotNetBar.ElementStyle
                        new_node.Style.Font = New System.Drawing.Font(nodeGroup.Style.Font.FontFamily, GetCustomFontSize(ApplicationState.CurrentFontSize))

                        'Passo l' id del gruppo al node, in modo da gestirlo per l'evento
                        b.Kind = CalibrationTreeBuilder.NodeKind.OGGETTO
                        b.IndexNodeInGroup = num_variables_in_object
                        b.GroupId = id_gruppo
                        new_node.DataKey = b

                        ' Movements is always "" here, so no numeric suffix is added to the
                        ' description or display id.
                        InitNodeCells(num_variables_in_object, ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object), new_node, Movements, _val, color_variable)

                        linear_array(i - 1) = new_node

                        ' Each created node adds the path parent_id;text to the object's Places,
                        ' so one object can list several tree locations.
                        ApplicationState.Calibrations(IDDevice).OGGETTI_ARRAY(num_variables_in_object).Places.Add(parent_id & ";" & new_node.Text)

                    End If

                End If

            Next

            ' numero_variabili_in_albero is a running total across calls and grows by the number
            ' of nodes added here.
            ApplicationState.Calibrations(IDDevice).numero_variabili_in_albero = ApplicationState.Calibrations(IDDevice).numero_variabili_in_albero + i

            ' If every counted object had an empty label, i is 0 and this gives a zero-length
            ' array, so AddRange adds nothing.
            ReDim Preserve linear_array(i - 1)
            nodeGroup.Nodes.AddRange(linear_array)

        End If
        ' Returns 0 when no object matched, or when the group was skipped above.
        Return i
    End Function


#End Region

End Module
End Namespace
