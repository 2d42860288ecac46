''' <summary>
''' Opening a text table database (EFITBaseNET) and reading its tables into a DataSet, as the device
''' and profile code does it for the legacy .DDB and .PDB files.
''' </summary>
Public Module ELVENODbModule

    ''' <summary>
    ''' Loads fileName into db with the given password; encrypted tells whether the file was
    ''' encrypted. False when the file could not be read.
    ''' </summary>
    Public Function ELVENODbOpen(ByRef db As EFITBaseNET, ByVal fileName As String, ByRef encrypted As Boolean, ByVal password As String, ByVal option1 As Boolean, ByVal option2 As Boolean) As Boolean
        If db Is Nothing Then db = New EFITBaseNET
        Dim loaded As Boolean = db.ELVENODtbLoad(fileName, password)
        encrypted = db.Encrypted
        Return loaded
    End Function

    ''' <summary>
    ''' Copies the tables of db (all of them when tableNames is empty) into ds, one DataTable each,
    ''' with the field types of the text database (a type without a .NET equivalent is kept as text).
    ''' </summary>
    Public Sub CaricaDatabaseTestoInDataSet(ByVal db As EFITBaseNET, ByVal tableNames() As String, ByRef ds As DataSet)
        If ds Is Nothing Then ds = New DataSet
        For t As Integer = 1 To db.ELVENODtbTablesCount
            Dim name As String = db.ELVENODtbTableName(t)
            If tableNames.Length > 0 AndAlso Not tableNames.Contains(name) Then Continue For
            If Not db.ELVENODtbSetActiveTable(name) Then Continue For
            Dim fieldNames() As String = Nothing, fieldTypes() As Integer = Nothing, fieldSizes() As Integer = Nothing, cells(,) As String = Nothing
            If Not db.ELVENODtbTableGetRecordMatrix(fieldNames, fieldTypes, fieldSizes, cells) Then Continue For
            If ds.Tables.Contains(name) Then ds.Tables.Remove(name)
            Dim table As DataTable = ds.Tables.Add(name)
            For f As Integer = 1 To UBound(fieldNames)
                Dim fieldType As Integer = If(GallaNor.CommonModuleAC.DBMsTypeName(fieldTypes(f)) = "", LandaVik.dbELVENODbTypeNumber.String, fieldTypes(f))
                table.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo(fieldNames(f), fieldType))
            Next
            For r As Integer = 1 To db.ELVENODtbTableRecordsCount
                Dim row As DataRow = table.NewRow()
                For f As Integer = 1 To UBound(fieldNames)
                    If cells(f, r) <> "" Then row(f - 1) = CTypeDynamic(cells(f, r), table.Columns(f - 1).DataType)
                Next
                table.Rows.Add(row)
            Next
        Next
    End Sub

End Module
