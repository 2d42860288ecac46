' Fills a TreeGridView with the device list that JalvaNoObj loads into a DataTable, then hides
' devices that match caller-supplied exclusion rules. Each table row becomes either a top-level
' node or a child of the nearest preceding top-level row, depending on its ChildrenCount. A hidden
' column on each node keeps OriginalDeviceIndex, which the pruning passes use to look the device
' up again in JalvaNoObj.deviceListDataSet's "Devices" table. Columns start with fixed sizing, and
' sizing to content is applied only after pruning.
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface
Imports ECTDbClassLibrary
Imports LandaVik
Imports AdvancedDataGridView

Public Module ECTDeviceListModule
    ''' <summary>
    ''' Two public file-name constants; nothing in this module reads them.
    ''' </summary>
    Public Const legacyDeviceListFileName As String = "Devices.xml"
    Public Const deviceListFileName As String = "Device.DLIX"

    ''' <summary>
    ''' Headers come from the Stringa_* texts, and the "used by display" column is shown only when
    ''' ShowUsedByDisplayColumn is exactly 1. RefusalConditionFields and RefusalConditionFieldValues
    ''' are read in pairs by index, so the value array must be at least as long as the field array.
    ''' AlterParameter, MyTitle and OscilloscopeEnabled are only passed on to the loader.
    ''' </summary>
    Public Sub CaricaListDeviceInExpandableDataGridView(ByVal ownerform As Form, _
                                                    ByVal MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, _
                                                    ByVal MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, _
                                                    ByVal JalvaNoObj As JalvaNo, _
                                                    ByVal AlterParameter As LorneNex.AlterDeviceEnum, _
                                                    ByVal MyTitle As String, _
                                                    ByVal listadevice As TreeGridView, _
                                                    ByVal ShowUsedByDisplayColumn As Integer, _
                                                    ByVal Stringa_Nome As String, _
                                                    ByVal Stringa_UsatoDaDisplay As String, _
                                                    ByVal Stringa_Descrizione As String, _
                                                    ByVal Stringa_Criptato As String, _
                                                    ByVal RefusalConditionFields() As String, _
                                                    ByVal RefusalConditionFieldValues() As Object, _
                                                    ByVal OscilloscopeEnabled As Boolean, _
                                                    Optional ByVal RefusalIfSumIsZeroFields() As String = Nothing)
        '==========================================================================
        'Measures the time required by LoadDeviceListDataTableFromFileAndAddMultiDevice
        Dim mysw As New Stopwatch()
        mysw.Start()

        Dim cp_string As String = ""

        With listadevice
            .BackgroundColor = Color.White
            .DefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.White
            .ColumnHeadersVisible = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            ' Nodes, rows and columns are cleared first so that calling this again on the same
            ' grid rebuilds it instead of adding to it.
            .Nodes.Clear()
            .Rows.Clear()

            .Columns.Clear()

            ' Add column headers.
            Dim valueColumn As New TreeGridColumn With {
                .Name = "ValueColumn",
                .HeaderText = Stringa_Nome
            }

            .Columns.Add(valueColumn)
            .Columns("ValueColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

            Dim activeColumn As New DataGridViewImageColumn With {
                .Name = "ActiveColumn",
                .HeaderText = Stringa_UsatoDaDisplay
            }

            .Columns.Add(activeColumn)
            ' While nodes are filled, every column keeps sizing mode None; the last block sets the
            ' final modes once pruning is done.
            .Columns("ActiveColumn").Visible = (ShowUsedByDisplayColumn = 1)
            If ShowUsedByDisplayColumn = 1 Then
                .Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            Else
                .Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            End If

            Dim encryptedColumn As New DataGridViewImageColumn With {
            .Name = "EncryptionColumn",
            .HeaderText = Stringa_Criptato
        }
            .Columns.Add(encryptedColumn)
            .Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .Columns("EncryptionColumn").Width = 40
            ' The encryption column is shown only if some device is encrypted; the fill loop sets
            ' its icons only when it is visible.
            .Columns("EncryptionColumn").Visible = JalvaNoObj.ThereAreEncryptedDevices()

            .Columns.Add("DescriptionColumn", Stringa_Descrizione)
            ' This hidden column holds each node's OriginalDeviceIndex, the row number used by
            ' every pruning pass to read fields from the "Devices" table.
            .Columns.Add("DeviceIndexColumn", "")
            .Columns("DeviceIndexColumn").Visible = False
        End With

        ' The returned table must have ChildrenCount, Unsupported, DeviceName, ELFName,
        ' MultiDevice, Description, Main, Encrypted, CP and OriginalDeviceIndex. Its rows are in
        ' tree order: a row with ChildrenCount >= 0 is top level, and a row with a negative value
        ' belongs to the last top-level row above it.
        Dim dtable As DataTable = JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(MyRemotableDatabaseManagementInterfaceObj, MyRemotable32AgentInterfaceObj, AlterParameter, MyTitle, False, True, OscilloscopeEnabled)
        ' One node is made for every row, but only supported child rows (ChildrenCount < 0) ever
        ' get attached to the tree; top-level rows get their own nodes below.
        Dim MyNode(dtable.Rows.Count - 1) As TreeGridNode
        Dim childrencount As Integer
        For i As Integer = 0 To dtable.Rows.Count - 1
            childrencount = dtable.Rows(i)("ChildrenCount")
            MyNode(i) = New TreeGridNode()
        Next

        Dim nodiradice(-1) As TreeGridNode
        Dim ir As Integer = -1

        ' Sized for the worst case, then trimmed to the number of top-level rows. Example:
        ' ChildrenCount values 2, -1, -1, 0 give roots at rows 0 and 3, so ir ends at 1 and the
        ' array keeps two nodes.
        ReDim nodiradice(dtable.Rows.Count - 1)
        For i As Integer = 0 To dtable.Rows.Count - 1
            childrencount = dtable.Rows(i)("ChildrenCount")
            If childrencount >= 0 Then
                ir += 1
                nodiradice(ir) = New TreeGridNode()
            End If
        Next
        ' With no top-level rows, ir stays -1 and the array becomes empty, so no root is added
        ' below.
        ReDim Preserve nodiradice(ir)

        ' Second pass: ir again counts top-level rows, so each child row goes to the root made for
        ' the closest top-level row above it. In the example, rows 1 and 2 go under nodiradice(0).
        ' Unsupported child rows are left out.
        ir = -1
        For i As Integer = 0 To dtable.Rows.Count - 1
            childrencount = dtable.Rows(i)("ChildrenCount")
            If childrencount >= 0 Then
                ir += 1
            Else
                If Not CBool(dtable.Rows(i)("Unsupported")) Then
                    nodiradice(ir).Nodes.Add(MyNode(i))
                End If
            End If
        Next

        ' Roots are added in table order, which lets the next loop find them by a running index.
        listadevice.Nodes.Clear()
        For i As Integer = 0 To UBound(nodiradice)
            listadevice.Nodes.Add(nodiradice(i))
        Next

        ' j is the index of the current root in listadevice.Nodes, and k the index of the current
        ' child inside it. The walk repeats the attach order, so it reaches each node in the same
        ' sequence it was built.
        Dim j As Integer = -1
        Dim k As Integer = -1
        Dim node As TreeGridNode = Nothing
        For i As Integer = 0 To dtable.Rows.Count - 1

            Dim cc As Integer = dtable.Rows(i)("ChildrenCount")
            If cc >= 0 Then
                k = -1
                j += 1
                ' When the index is past the last root, node keeps its previous value.
                If j < listadevice.Nodes.Count Then
                    node = listadevice.Nodes(j)
                End If
            Else
                If Not CBool(dtable.Rows(i)("Unsupported")) Then
                    k += 1
                    node = listadevice.Nodes(j).Nodes(k)
                End If
            End If

            ' Name, description, icons and index are written only for top-level rows without
            ' children (cc = 0) and for supported children. Unsupported rows have no node, so
            ' nothing is written for them.
            If cc = 0 Or (cc < 0 And Not CBool(dtable.Rows(i)("Unsupported"))) Then
                If cc = 0 Then
                    node.Cells(listadevice.Columns("ValueColumn").Index).Value =
                    StringaNonNull(dtable.Rows(i), "DeviceName")
                Else
                    node.Cells(listadevice.Columns("ValueColumn").Index).Style.BackColor = Color.White
                    ' For a multi-device child the shown name joins both fields, for example
                    ' DeviceName "PLC1" and ELFName "Axis" give "PLC1.Axis"; otherwise only
                    ' ELFName is shown.
                    If dtable.Rows(i)("MultiDevice") Then
                        node.Cells(listadevice.Columns("ValueColumn").Index).Value =
                        StringaNonNull(dtable.Rows(i), "DeviceName") & "." & StringaNonNull(dtable.Rows(i), "ELFName")
                    Else
                        node.Cells(listadevice.Columns("ValueColumn").Index).Value =
                        StringaNonNull(dtable.Rows(i), "ELFName")
                    End If
                End If
                cp_string = ""


                cp_string = StringaNonNull(dtable.Rows(i), "Description")

                node.Cells(listadevice.Columns("DescriptionColumn").Index).Value =
                    cp_string
                ' The Main flag picks the icon: one image when set, the sleep image when not.
                If dtable.Rows(i)("Main") Then
                    node.Cells(listadevice.Columns("ActiveColumn").Index).Value = My.Resources.DataContainer_MoveNextHS
                Else
                    node.Cells(listadevice.Columns("ActiveColumn").Index).Value = My.Resources.Sleep16t
                End If
                ' Encrypted rows get the key image when CP is also set and the lock image
                ' otherwise; rows that are not encrypted get the empty image.
                If listadevice.Columns("EncryptionColumn").Visible Then
                    If dtable.Rows(i)("Encrypted") Then
                        If dtable.Rows(i)("CP") Then
                            node.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.chiave
                        Else
                            node.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.lock
                        End If
                    Else
                        node.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.emptyimage
                    End If
                End If
                node.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value =
                    CInt(dtable.Rows(i)("OriginalDeviceIndex"))
            ElseIf cc > 0 Then
                ' Parent rows (cc > 0) get only a name, the index and empty images, and no
                ' description.
                node.Cells(listadevice.Columns("ActiveColumn").Index).Value = My.Resources.emptyimage
                node.Cells(listadevice.Columns("ValueColumn").Index).Value =
                StringaNonNull(dtable.Rows(i), "DeviceName")
                node.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value = CInt(dtable.Rows(i)("OriginalDeviceIndex"))
                node.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.emptyimage
            End If
        Next i


        ' ricerco quali rami ritirare
        For i As Integer = 0 To RefusalConditionFields.Length - 1
            ' An empty field name is skipped, and so is a field missing from the loaded table; the
            ' values themselves are read from the "Devices" table, indexed by the node's stored
            ' device index.
            If RefusalConditionFields(i) <> "" Then
                If dtable.Columns.Contains(RefusalConditionFields(i)) Then
                    'cerco i nodi foglia
                    Dim noNodeFound As Boolean
                    For Each parentNode As TreeGridNode In listadevice.Nodes
                        'cerco i nodi foglia nella treeview e se vi sono rami che non soddisfano le condizioni di esclusione li elimino
                        Do
                            noNodeFound = True
                            For Each node1 As TreeGridNode In parentNode.Nodes
                                Dim di As Integer = node1.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                                ' Equals on the boxed cell value matches only when the type and
                                ' the value both match, so an Integer 0 in the table is not equal
                                ' to a Long 0 or to False given by the caller.
                                If JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di)(RefusalConditionFields(i)).
                                            Equals(RefusalConditionFieldValues(i)) Then
                                    ' Removing from the collection being enumerated would break
                                    ' the For Each, so the scan exits after each removal and the
                                    ' Do loop starts it again, until a full pass removes nothing.
                                    parentNode.Nodes.Remove(node1)
                                    noNodeFound = False
                                    Exit For
                                End If
                            Next 'sui figli (diventati da eliminare)
                        Loop While Not noNodeFound

                    Next 'nei fratelli
                    'fine pulizia nodi che contengono solo nodi foglia non autorizzati
                    'Controllo e pulisco i nodi foglia non previsti visto che la loro appartenenza ad un ramo è garantita dal test precedente
                    Do
                        ' Root cleanup for this field: a parent (ChildrenCount > 0) with no
                        ' remaining children is removed, even if its children were left out
                        ' earlier as unsupported, and a childless root (ChildrenCount = 0) is
                        ' removed when it matches the refusal value. The same
                        ' restart-after-removal loop is used.
                        noNodeFound = True
                        For Each node1 As TreeGridNode In listadevice.Nodes
                            Dim di As Integer = node1.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                            If CInt(JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di).Item("ChildrenCount")) > 0 Then
                                'è un nodo genitore
                                If node1.Nodes.Count = 0 Then
                                    listadevice.Nodes.Remove(node1)
                                    noNodeFound = False
                                    Exit For
                                End If
                            ElseIf CInt(JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di).Item("ChildrenCount")) = 0 Then
                                If JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di).Item(RefusalConditionFields(i)).
                                    Equals(RefusalConditionFieldValues(i)) Then
                                    listadevice.Nodes.Remove(node1)
                                    'condizione non soddisfatta elimino il nodo
                                    noNodeFound = False
                                    Exit For
                                End If
                            End If
                        Next
                    Loop While Not noNodeFound

                End If
            End If
        Next
        'questo codice di eliminazione è diverso e mirato ad eliminare solo i nodi che hanno i valori dei campi elencati sommati a 0
        'per ora lo supportiamo fino alla profondità 2 dell'albero.
        If RefusalIfSumIsZeroFields IsNot Nothing Then
            ' If any listed field is missing from the loaded table, the whole sum rule is skipped,
            ' not just that field.
            Dim AllColumnExistsInDtable As Boolean = True
            Dim fieldIndex As Integer
            For fieldIndex = 0 To RefusalIfSumIsZeroFields.Length - 1
                If Not dtable.Columns.Contains(RefusalIfSumIsZeroFields(fieldIndex)) Then
                    AllColumnExistsInDtable = False
                    Exit For
                End If
            Next
            If AllColumnExistsInDtable Then
                Dim noNodeFound As Boolean
                For Each parentNode As TreeGridNode In listadevice.Nodes
                    'cerco i nodi foglia nella treeview e se vi sono rami che non soddisfano le condizioni di esclusione li elimino
                    Do
                        noNodeFound = True
                        ' Each child's listed fields are converted with CInt and summed. Values 0
                        ' and 0 give 0, and so do 2 and -2; in both cases the child is removed. A
                        ' DBNull value makes CInt throw.
                        For Each node1 As TreeGridNode In parentNode.Nodes
                            Dim di As Integer = node1.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                            'verifico se il sommatorio è 0
                            Dim sum As Integer = 0
                            For fieldIndex = 0 To RefusalIfSumIsZeroFields.Length - 1
                                sum += CInt(JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di)(RefusalIfSumIsZeroFields(fieldIndex)))
                            Next
                            If sum = 0 Then
                                parentNode.Nodes.Remove(node1)
                                noNodeFound = False
                                Exit For
                            End If
                        Next 'sui figli (diventati da eliminare)
                    Loop While Not noNodeFound

                Next 'nei fratelli
                'fine pulizia nodi che contengono solo nodi foglia non autorizzati

                'Controllo e pulisco i nodi foglia non previsti visto che la loro appartenenza ad un ramo è garantita dal test precedente
                Do
                    ' Same root cleanup as above, but a childless root is removed when its field
                    ' sum is zero instead of when it matches a value.
                    noNodeFound = True
                    For Each node1 As TreeGridNode In listadevice.Nodes
                        Dim di As Integer = node1.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                        If CInt(JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di).Item("ChildrenCount")) > 0 Then
                            'è un nodo genitore
                            If node1.Nodes.Count = 0 Then
                                listadevice.Nodes.Remove(node1)
                                noNodeFound = False
                                Exit For
                            End If
                        ElseIf CInt(JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di).Item("ChildrenCount")) = 0 Then
                            'verifico se il sommatorio è 0
                            Dim sum As Integer = 0
                            For fieldIndex = 0 To RefusalIfSumIsZeroFields.Length - 1
                                sum += CInt(JalvaNoObj.deviceListDataSet.Tables("Devices").Rows(di)(RefusalIfSumIsZeroFields(fieldIndex)))
                            Next
                            If sum = 0 Then
                                listadevice.Nodes.Remove(node1)
                                noNodeFound = False
                                Exit For
                            End If
                        End If
                    Next
                Loop While Not noNodeFound
            End If
        End If
        'aggiusto la larghezza della colonna in modo che non tagli le informazioni presenti
        With listadevice
            ' Sizing to content is set only now, so widths match the rows that survived pruning;
            ' the hidden active column stays at None.
            .Columns("ValueColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            If ShowUsedByDisplayColumn = 1 Then
                .Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            Else
                .Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            End If
            .Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

        End With

        ' The measured time is not read after the stopwatch stops.
        mysw.Stop()

    End Sub


End Module
