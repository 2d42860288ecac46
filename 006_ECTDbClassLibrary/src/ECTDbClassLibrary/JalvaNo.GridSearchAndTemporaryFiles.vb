' Builds and filters a device list grid, and adds a disposable wrapper that stages a file as a
' local working copy, plus a shared set of exit codes. BuildDeviceGridColumns must run first. It
' recreates the columns, always adding the device name, device version, device index and
' description columns, and adding the others only when their names are in the caller's list. It
' returns each column's position through ByRef arguments. SearchDevice then shows or hides the
' existing rows by a case-insensitive substring match, relying on the DeviceIndexColumn and
' ValueColumn that the builder creates, and VisibleRowCount and EnsureOneRowIsSelected work on the
' row visibility it leaves. TemporaryLocalFile copies a non-relative path to a temporary path in
' its constructor; in Dispose it copies that file back only when its MD5 hash changed, then
' deletes it.
Imports System.Drawing
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik
Imports LorneDor
Imports AlreTec

Namespace ECTDbClassLibrary

Partial Public Class JalvaNo
    Implements IDisposable

#Region "SuperGrid Functions"
    ''' <summary>
    ''' Rebuilds every column from scratch and reports each column's position through the ByRef
    ''' index arguments; an optional column whose name is absent from visibleColumns is not created
    ''' and reports -1. Example: with visibleColumns holding ValueColumn, DescriptionColumn and
    ''' IDAppColumn, the indexes are value 0, device version 1, device index 2, description 3 and
    ''' app address 4, and every other optional index is -1. Header texts come from
    ''' VOCEDIDATABASEMENU, which is VoceDiDatabaseMenu below, since Visual Basic names ignore case.
    ''' </summary>
    Private Sub BuildDeviceGridColumns(ByRef grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal menuDataSet As DataSet, ByVal langString As String, ByVal visibleColumns As List(Of String), ByRef valueColumnIndex As Integer, ByRef deviceVersionColumnIndex As Integer, ByRef multiIdColumnIndex As Integer, ByRef activeColumnIndex As Integer, ByRef encryptionColumnIndex As Integer, ByRef deviceIndexColumnIndex As Integer, ByRef descriptionColumnIndex As Integer, ByRef appBaseAddressColumnIndex As Integer, ByRef appAddressColumnIndex As Integer, ByRef appBitrateColumnIndex As Integer, ByRef appLineColumnIndex As Integer, ByRef kernelBaseAddressColumnIndex As Integer, ByRef kernelAddressColumnIndex As Integer, ByRef kernelBitrateColumnIndex As Integer, ByRef kernelLineColumnIndex As Integer, ByRef versionColumnIndex As Integer)

        ' Rows and columns are emptied before anything is added, so the indexes returned by
        ' Columns.Add start at 0 and any index a caller kept from an earlier build no longer
        ' applies.
        grid.PrimaryGrid.Rows.Clear()
        grid.PrimaryGrid.Columns.Clear()
        grid.PrimaryGrid.ClearAll()
        grid.Refresh()

        ' Any one of these names in visibleColumns, VersionColumn included, makes the description
        ' column fill the remaining width instead of sizing to its cells.
        Dim addressColumnNames As New List(Of String) _
        (New String() {"ToECU_IDAppColumn", "IDAppColumn",
                       "BitRateAppColumn", "LineAppColumn",
                       "ToECU_IDKerColumn", "IDKerColumn",
                       "BitRateKerColumn", "LineKerColumn", "VersionColumn"
                       })
        Dim hasAddressColumns As Boolean = False
        For Each columnName In addressColumnNames
            If visibleColumns.Contains(columnName) Then
                hasAddressColumns = True
                Exit For
            End If
        Next

        Dim valueColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
        Dim deviceVersionColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
        Dim deviceIndexColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
        Dim descriptionColumn As DevComponents.DotNetBar.SuperGrid.GridColumn

        valueColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn
        valueColumn.Name = "ValueColumn"
        ' Value cells merge with CellMergeMode.On; SearchDevice briefly switches this to
        ' Contiguous and back, so it relies on this column being named ValueColumn.
        valueColumn.CellMergeMode = DevComponents.DotNetBar.SuperGrid.CellMergeMode.On
        valueColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        valueColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "DeviceName_Column")
        valueColumn.AutoSizeMode = ColumnAutoSizeMode.Fill
        valueColumn.CellStyles.Default.Font = New Font(grid.Font.FontFamily, grid.Font.Size, FontStyle.Bold)
        valueColumnIndex = grid.PrimaryGrid.Columns.Add(valueColumn)

        ' Added unconditionally, like the value, index and description columns; whether it shows
        ' is decided only by the visibility loop at the end.
        deviceVersionColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn
        deviceVersionColumn.Name = "DeviceVersionColumn"
        deviceVersionColumn.ColumnSortMode = ColumnSortMode.None
        deviceVersionColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        deviceVersionColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "ELFName_Column")
        deviceVersionColumnIndex = grid.PrimaryGrid.Columns.Add(deviceVersionColumn)

        ' Each optional column first sets its index to -1, so a caller can test for absence; the
        ' same pattern repeats for every optional column below.
        multiIdColumnIndex = -1
        If visibleColumns.Contains("DeviceMultiIDColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn.Name = "DeviceMultiIDColumn"
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "DeviceMultiID_Column")

            multiIdColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If

        activeColumnIndex = -1
        If visibleColumns.Contains("ActiveColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn.Name = "ActiveColumn"
            ' The active and encryption columns use an image editor and have filtering turned off,
            ' and SearchDevice never matches their cells.
            newColumn.EditorType = GetType(GridImageEditControl)
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.False
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "UsedByDisplays_Column")

            activeColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        encryptionColumnIndex = -1
        If visibleColumns.Contains("EncryptionColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn.Name = "EncryptionColumn"
            newColumn.EditorType = GetType(GridImageEditControl)
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.False
            ' With AutoSizeMode NotSet and Width 25, this image column keeps a fixed narrow width.
            newColumn.AutoSizeMode = ColumnAutoSizeMode.NotSet
            newColumn.Width = 25
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "Encrypted_Column")

            encryptionColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If

        ' Always created because SearchDevice reads this cell in every row with CInt; it is hidden
        ' at the end, and SearchDevice skips hidden cells, so a search never matches the index.
        deviceIndexColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("DeviceIndexColumn")
        deviceIndexColumn.ColumnSortMode = ColumnSortMode.None
        deviceIndexColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.False
        deviceIndexColumn.HeaderText = ""
        deviceIndexColumnIndex = grid.PrimaryGrid.Columns.Add(deviceIndexColumn)

        descriptionColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("DescriptionColumn")
        descriptionColumn.ColumnSortMode = ColumnSortMode.None
        descriptionColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
        descriptionColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "Description_Column")
        descriptionColumnIndex = grid.PrimaryGrid.Columns.Add(descriptionColumn)
        ' Example: visibleColumns holding only ValueColumn and DescriptionColumn gives AllCells;
        ' adding LineKerColumn switches it to Fill.
        If hasAddressColumns Then
            grid.PrimaryGrid.Columns("DescriptionColumn").AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        Else
            grid.PrimaryGrid.Columns("DescriptionColumn").AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCells
        End If

        ' The address columns follow in a fixed order: application base address, address, bit rate
        ' and line, then the same four for kernel, then version. Their positions shift when
        ' earlier optional columns are omitted, and only the bit rate, line and version columns
        ' allow filtering.
        appBaseAddressColumnIndex = -1
        If visibleColumns.Contains("ToECU_IDAppColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("ToECU_IDAppColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.False
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "ApplicationBaseAddess_Column")

            appBaseAddressColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        appAddressColumnIndex = -1
        If visibleColumns.Contains("IDAppColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("IDAppColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.False
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "ApplicationAddess_Column")
            appAddressColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        appBitrateColumnIndex = -1
        If visibleColumns.Contains("BitRateAppColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("BitRateAppColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "ApplicationBitrate_Column")
            appBitrateColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        appLineColumnIndex = -1
        If visibleColumns.Contains("LineAppColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("LineAppColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "ApplicationLine_Column")
            appLineColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        kernelBaseAddressColumnIndex = -1
        If visibleColumns.Contains("ToECU_IDKerColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("ToECU_IDKerColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.False
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "KernelBaseAddess_Column")
            kernelBaseAddressColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        kernelAddressColumnIndex = -1
        If visibleColumns.Contains("IDKerColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("IDKerColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.False
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "KernelAddess_Column")
            kernelAddressColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        kernelBitrateColumnIndex = -1
        If visibleColumns.Contains("BitRateKerColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("BitRateKerColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "KernelBitrate_Column")
            kernelBitrateColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        kernelLineColumnIndex = -1
        If visibleColumns.Contains("LineKerColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("LineKerColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "KernelLine_Column")
            kernelLineColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If
        versionColumnIndex = -1
        If visibleColumns.Contains("VersionColumn") Then
            Dim newColumn As DevComponents.DotNetBar.SuperGrid.GridColumn
            newColumn = New DevComponents.DotNetBar.SuperGrid.GridColumn("VersionColumn")
            newColumn.ColumnSortMode = ColumnSortMode.None
            newColumn.EnableFiltering = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True
            newColumn.HeaderText = VOCEDIDATABASEMENU(menuDataSet, "DeviceList", langString, "DatabaseVersion_Column")
            versionColumnIndex = grid.PrimaryGrid.Columns.Add(newColumn)
        End If


        ' Visibility is decided by name for every created column, so a column created
        ' unconditionally but absent from visibleColumns stays hidden; the encryption column also
        ' needs ThereAreEncryptedDevices() to be True.
        For Each column As DevComponents.DotNetBar.SuperGrid.GridColumn In grid.PrimaryGrid.Columns
            If column.Name = "EncryptionColumn" Then
                column.Visible = visibleColumns.Contains(column.Name) And ThereAreEncryptedDevices()
            Else
                column.Visible = visibleColumns.Contains(column.Name)
            End If
        Next

        ' Set after the loop, so the index column stays hidden even when its name is in
        ' visibleColumns.
        grid.PrimaryGrid.Columns(deviceIndexColumnIndex).Visible = False    'Per nascondere la colonna con l'indice del database
    End Sub
#End Region

#Region "SearchDevice"

    ''' <summary>
    ''' Counts only rows directly in PrimaryGrid.Rows whose Visible flag is set; after SearchDevice
    ''' this is the number of matching rows, or all rows when the search text was empty.
    ''' </summary>
    Public Function VisibleRowCount(ByVal ListaDeviceSuperGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl) As Integer
        Dim rowCount As Integer = 0
        For Each row As GridRow In ListaDeviceSuperGrid.PrimaryGrid.Rows
            If row.Visible Then rowCount += 1
        Next
        Return rowCount
    End Function
    ''' <summary>
    ''' Filters rows in place by toggling Visible and removes none. Each row is tested against the
    ''' text of its visible cells, skipping version, active and encryption cells, with a
    ''' case-insensitive substring match. Example: search text "ab" matches a cell "Cable" because
    ''' "CABLE" contains "AB". The grid must already have DeviceIndexColumn and ValueColumn, as
    ''' BuildDeviceGridColumns creates them.
    ''' </summary>
    Public Sub SearchDevice(ByVal ListaDeviceSuperGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal wildcardstring As String)

        ' Decides whether the multi-ID column may be shown at all, while the second flag records
        ' whether a shown row really belongs to a multi-device.
        Dim ThereAreASometimesMultidevice As Boolean = ThereAreMultiIDDevices()

        Dim ThereAreASometimesMultidevice2 As Boolean = False
        Dim visibleCount As Integer = 0
        ' An empty search shows every row and lets the multi-ID column follow the first flag
        ' alone.
        If wildcardstring = "" Then

            For Each row As GridRow In ListaDeviceSuperGrid.PrimaryGrid.Rows
                row.Visible = True
                visibleCount = visibleCount + 1
            Next
            ThereAreASometimesMultidevice2 = ThereAreASometimesMultidevice
        Else

            For Each row As GridRow In ListaDeviceSuperGrid.PrimaryGrid.Rows
                Dim found As Boolean = False
                ' Read before scanning the cells because GetDevice_MultiDevice needs it once a
                ' match is found; the cell value must convert to Integer.
                Dim deviceIndex As Integer = CInt(row.Cells("DeviceIndexColumn").Value)
                For Each cell As GridCell In row.Cells
                    If cell.GridColumn.Visible Then
                        Select Case cell.GridColumn.Name
                            Case "VersionColumn", "ActiveColumn", "EncryptionColumn"

                            Case Else
                                ' The first matching cell ends the scan of this row either way. A
                                ' row whose device is a multi-device also sets the second flag, so
                                ' the multi-ID column shows only if at least one matching row is
                                ' such a device.
                                If cell.Value.ToString.ToUpper.Contains(wildcardstring.ToUpper) Then
                                    found = True
                                    If Not GetDevice_MultiDevice(deviceIndex) Then
                                        Exit For
                                    Else
                                        ThereAreASometimesMultidevice2 = True
                                        Exit For
                                    End If
                                End If
                        End Select
                    End If
                Next
                If found Then
                    visibleCount = visibleCount + 1
                End If
                row.Visible = found
            Next
        End If
        ' When at least one row is shown, the value column's merge mode goes to Contiguous and the
        ' grid's auto-size mode to AllCellsExceptHeader, then to Fill and On, followed by a
        ' refresh; with no visible rows the whole step is skipped.
        If visibleCount > 0 Then
            ListaDeviceSuperGrid.PrimaryGrid.Columns("ValueColumn").CellMergeMode = DevComponents.DotNetBar.SuperGrid.CellMergeMode.Contiguous
            ListaDeviceSuperGrid.PrimaryGrid.ColumnAutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.AllCellsExceptHeader
            ListaDeviceSuperGrid.PrimaryGrid.ColumnAutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
            ListaDeviceSuperGrid.PrimaryGrid.Columns("ValueColumn").CellMergeMode = DevComponents.DotNetBar.SuperGrid.CellMergeMode.On
            ListaDeviceSuperGrid.Refresh()
        End If
        ' The multi-ID column exists only if BuildDeviceGridColumns was given its name, hence the
        ' Contains checks; when no device is multi-ID it stays hidden even for an empty search.
        If ThereAreASometimesMultidevice Then
            If ListaDeviceSuperGrid.PrimaryGrid.Columns.Contains("DeviceMultiIDColumn") Then
                ListaDeviceSuperGrid.PrimaryGrid.Columns("DeviceMultiIDColumn").Visible = ThereAreASometimesMultidevice2
            End If
        Else
            If ListaDeviceSuperGrid.PrimaryGrid.Columns.Contains("DeviceMultiIDColumn") Then
                ListaDeviceSuperGrid.PrimaryGrid.Columns("DeviceMultiIDColumn").Visible = False
            End If
        End If

        ' Called only while the grid control itself is visible.
        If ListaDeviceSuperGrid.Visible Then
            IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ListaDeviceSuperGrid)
        End If
    End Sub

    ''' <summary>
    ''' Leaves the grid with a selected row, if any row is visible, and makes the first selected row
    ''' the active one. An empty grid returns at once; a grid with nothing selected and no visible
    ''' row returns with nothing changed.
    ''' </summary>
    Public Sub EnsureOneRowIsSelected(ByVal ListaDeviceSuperGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        If ListaDeviceSuperGrid.PrimaryGrid.Rows.Count = 0 Then Exit Sub
        Dim nrow As GridRow

        If ListaDeviceSuperGrid.PrimaryGrid.SelectedRowCount = 0 Then
            ' With nothing selected, the first visible row is selected and scrolled to the top of
            ' the view.
            If Not (ListaDeviceSuperGrid.PrimaryGrid.FirstVisibleRow Is Nothing) Then

                Dim selectedrow As GridRow = CType(ListaDeviceSuperGrid.PrimaryGrid.FirstVisibleRow, GridRow)
                selectedrow.IsSelected = True
                ListaDeviceSuperGrid.PrimaryGrid.FirstOnScreenRowIndex = selectedrow.RowIndex

            End If
        End If

        ' Still zero here means no visible row existed, so there is no row to make active.
        If ListaDeviceSuperGrid.PrimaryGrid.SelectedRowCount = 0 Then Exit Sub

        ' If reading the first selected row fails, the method returns without touching the active
        ' row.
        Try
            nrow = CType(ListaDeviceSuperGrid.PrimaryGrid.GetSelectedRows.Item(0), GridRow)
        Catch
            Exit Sub
        End Try
        If ListaDeviceSuperGrid.PrimaryGrid.ActiveRow Is Nothing Then
            ' no active row set; set it.
            ListaDeviceSuperGrid.PrimaryGrid.SetActiveRow(nrow)
            Exit Sub
        End If

        ' Rows are compared by RowIndex, so SetActiveRow runs only when the active row differs
        ' from the first selected row.
        If ListaDeviceSuperGrid.PrimaryGrid.ActiveRow.RowIndex = nrow.RowIndex Then
            ' same row, nothing to do
            Exit Sub
        End If

        ' row changed; make the selected row the active one
        ListaDeviceSuperGrid.PrimaryGrid.SetActiveRow(nrow)
    End Sub

#End Region

#Region "Funzioni Varie"
    ''' <summary>
    ''' Fetches the text for entry VOCE of table TABELLA in language langString through
    ''' GallaNor.EvneZa.GetMenuItem, passing an empty string as its fifth argument and arg unchanged
    ''' (Nothing when omitted), then passes the result through
    ''' ReplaceNewLineEscapeWithEnvironmentNewLine.
    ''' </summary>
    Public Function VoceDiDatabaseMenu(ByVal devicelistmenu As DataSet, _
                                       ByVal TABELLA As String, ByVal langString As String, ByVal VOCE As String, Optional ByVal arg() As String = Nothing) As String
        Return ReplaceNewLineEscapeWithEnvironmentNewLine(GallaNor.EvneZa.GetMenuItem(devicelistmenu, TABELLA, langString, VOCE, "", arg))
    End Function

#Region "Notifica della lista dei device al menu"
    ''' <summary>
    ''' Looks up a window handle by the window name and, when the handle is nonzero, sends it
    ''' LandaVik.LorneNex.WM_ECTDN_DEVICELISTSTATUSCHANGE with 4 and 0 as the message parameters. On
    ''' Error Resume Next hides every failure, so a caller cannot tell whether the message was sent.
    ''' </summary>
    Public Sub NotifyDeviceListStatusChange()
        On Error Resume Next

        Dim messageManagerHandle As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")

        If CInt(messageManagerHandle) <> 0 Then
            GallaNor.MessageModule.SuperSendMessage(messageManagerHandle, LandaVik.LorneNex.WM_ECTDN_DEVICELISTSTATUSCHANGE, 4, 0)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' As a Structure it is copied on each assignment; a default instance has Nothing strings,
    ''' False for the flag and the default Date value.
    ''' </summary>
    Public Structure FileListType
        Public Name As String
        Public ELFESTName As String
        Public CompleteName As String
        Public FileDate As Date
        Public VirtualDeviceWithNameSameAsFamilyNameButDoesNotExistOnFileSystem As Boolean
    End Structure

#End Region

End Class

#Region "TemporaryLocalFile"
''' <summary>
''' Gives callers a single path, TemporaryLocalFileName, for a file that may lie outside the service
''' folder, and is meant for a Using block: the constructor prepares the working copy and Dispose
''' writes changes back and deletes it. Callers should check Status, because on errorStatus the name
''' may be empty or point to a file that was not prepared.
''' </summary>
Public Class TemporaryLocalFile
    Implements IDisposable
    Public Enum Statusenum
        noNeedForLocalFileCopyStatus
        localFileToServiceInsteadOfNetworkFile
        errorStatus
    End Enum
    ''' <summary>
    ''' Holds a Statusenum value as an Integer, and Status exposes it the same way, so callers
    ''' compare it with Statusenum members.
    ''' </summary>
    Private _status As Integer
    Private _originalFileName As String
    Private _temporaryLocalFileName As String
    ''' <summary>
    ''' Hash of the original taken before copying; it stays Nothing when the original did not exist,
    ''' and Dispose compares the working copy against it.
    ''' </summary>
    Private _md5_original As String
    Public ReadOnly Property Status() As Integer
        Get
            Return _status
        End Get
    End Property
    Public ReadOnly Property TemporaryLocalFileName() As String
        Get
            Return _temporaryLocalFileName
        End Get
    End Property
    ''' <summary>
    ''' Returns the MD5 of the file's contents as 32 lowercase hex characters, or an empty string
    ''' when the file is absent. Each byte becomes two digits with a leading zero, so a byte of 10
    ''' gives "0a".
    ''' </summary>
    Private Function GetMD5Hash(ByVal filename As String) As String
        If Not File.Exists(filename) Then Return ""
        Using md5Hash As MD5 = MD5.Create
            Using stream As FileStream = File.OpenRead(filename)
                Dim hash As Byte() = md5Hash.ComputeHash(stream)
                Dim sBuilder As New StringBuilder()
                ' Convert the byte array to hexadecimal string
                For i As Integer = 0 To hash.Length - 1
                    sBuilder.Append(hash(i).ToString("x2"))
                Next
                Return sBuilder.ToString
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Only a path that GetPathType classifies as relative is used directly, with no copy. Any
    ''' other path gets a working copy at the path from RemoteDatabaseTransfer.GetTempFilePath. The
    ''' copy is made only if the original exists. For a new file the working path therefore starts
    ''' absent, and if something is created there, its hash differs from Nothing, so Dispose copies
    ''' it to the original location.
    ''' </summary>
    Public Sub New(ByVal filename As String)
        'Solo per estrarre un file da fuori la cartella di servizio e metterlo temporaneamente come parametro di un setup senza provocare dei problemi 
        'al multiuser aggiornando il file ogni qualvolta viene fatta una modifica con il setup. 
        'Il catalogo.bin è (credo) l'unico file che verificherà questa funzione che dovrà utilizzare un file temporaneo all'interno della cartella di servizio
        _status = Statusenum.noNeedForLocalFileCopyStatus
        _originalFileName = filename
        Select Case GetPathType(_originalFileName)
            Case LandaVik.FileModule.PathType.relativePathType
                'The original file is in the service folder, so I don't have to copy to a local file forlder
                _temporaryLocalFileName = filename
            Case Else
                'The original file is not in the service folder, therefore I must allocate a temporary file in the service folder.
                _status = Statusenum.localFileToServiceInsteadOfNetworkFile
                If IO.File.Exists(_originalFileName) Then
                    _md5_original = GetMD5Hash(_originalFileName)
                End If
                ' An empty name means no temporary path could be derived, so the status becomes
                ' errorStatus and nothing is copied.
                _temporaryLocalFileName = RemoteDatabaseHelpers.RemoteDatabaseTransfer.GetTempFilePath(_originalFileName)
                If _temporaryLocalFileName = "" Then
                    _status = Statusenum.errorStatus
                    SendDebugMessage(DebugLevelEnum.BasicLevel, "Unable to get the temporary file name derived from : " & _originalFileName)
                    Exit Sub
                End If
                ' Names are compared case-insensitively; a derived path equal to the original
                ' would make the copy target the same file, so that case is set to errorStatus
                ' instead.
                If Not _originalFileName.ToUpper = _temporaryLocalFileName.ToUpper Then
                    ' A leftover working file is deleted first, so the working path holds either a
                    ' fresh copy or nothing; if it cannot be deleted, the constructor stops with
                    ' errorStatus.
                    If System.IO.File.Exists(_temporaryLocalFileName) Then
                        Try
                            System.IO.File.Delete(_temporaryLocalFileName)
                        Catch ex As Exception
                            _status = Statusenum.errorStatus
                            Exit Sub
                        End Try
                    End If
                    Try
                        If IO.File.Exists(_originalFileName) Then
                            ' Overwrites the working path; a copy failure sets errorStatus, after
                            ' which Dispose neither copies back nor deletes.
                            IO.File.Copy(_originalFileName, _temporaryLocalFileName, True)
                        End If

                    Catch ex As Exception
                        _status = Statusenum.errorStatus
                    End Try
                Else
                    SendDebugMessage(DebugLevelEnum.BasicLevel, "The original file name and the derived temporary file name are the same: " & _originalFileName)
                    _status = Statusenum.errorStatus
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Only the working-copy status does anything. When the working file exists and its hash
    ''' differs from the one taken at construction, it is copied over the original, and it is then
    ''' deleted either way. Example: opened and saved without edits, the hash is the same, so the
    ''' original is untouched and only the copy is removed. A failed copy-back is logged and a
    ''' failed delete is ignored; a second call finds no file once the first deletion succeeded.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Select Case Status
            Case Statusenum.noNeedForLocalFileCopyStatus
                'Non devo fare niente
            Case Statusenum.localFileToServiceInsteadOfNetworkFile
                If System.IO.File.Exists(_temporaryLocalFileName) Then
                    'Il file è da riaggiornare e trasferire nella cartella originale. 
                    If Not GetMD5Hash(_temporaryLocalFileName) = _md5_original Then
                        Try
                            System.IO.File.Copy(_temporaryLocalFileName, _originalFileName, True)
                        Catch ex As Exception
                            SendDebugMessage(LandaVik.DebugLevelEnum.BasicLevel, "Unable to update the file: " & _originalFileName)
                        End Try
                    End If
                    Try
                        System.IO.File.Delete(_temporaryLocalFileName)
                    Catch ex As Exception

                    End Try
                End If
            Case Else
        End Select
    End Sub

End Class
#End Region

End Namespace

Namespace ECTDbClassLibrary
    ''' <summary>
    ''' Exit codes for the device editor; the second group of names reuses the first group's values,
    ''' except ECTHIDE, which has its own value.
    ''' </summary>
    Public Module IxdeLioSharedEnumsModule
        Public Enum IxdeLioExitCode
            OkAndContinue = 0
            OkAndStop = 2
            UnableToFindActionToPerformOnDevice = 3
            DeviceIsProtected = 10
            WrongDeviceIndex = 21
            TheDatabaseIsNotADevice = 22
            WrongChecksum = 23
            UnableToLoadDevice = 24
            UnableToFindECUCOmmServer = 25
            UnableToWriteThe1253VersioneOfTheDevice = 26
            ' The device editor's names: Ok, the neither-edit-nor-export start, a protected device,
            ' a device that does not load or is not a device, the 1252 export that fails, and the
            ' close asked by the main menu.
            Ok = OkAndContinue
            ECTHIDE = 1
            ''' <summary>
            ''' Because these names share values, a Select Case on 24 matches both
            ''' UnableToLoadDevice and Ukno, and converting such a value to text may yield either
            ''' name.
            ''' </summary>
            ImpossibleToLaunchDeviceEditor = UnableToFindActionToPerformOnDevice
            DeviceDbNotEncrypted = DeviceIsProtected
            Ukno = UnableToLoadDevice
            DatabaseIntegrityCheckFailed = TheDatabaseIsNotADevice
            ImpossibleToEncodeFile = UnableToWriteThe1253VersioneOfTheDevice
        End Enum
    End Module
End Namespace
