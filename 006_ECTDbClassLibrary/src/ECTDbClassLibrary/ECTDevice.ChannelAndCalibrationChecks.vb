Imports GallaNor
Imports LandaVik
Imports LandaVik.StringModule

Namespace ECTDbClassLibrary
Partial Public Class ECTDevice

    ''' <summary>
    ''' Representation index of a type code: the high byte, without the data-type byte that also
    ''' holds the potentiometer flag.
    ''' </summary>
    Public Function GetRepresentationIndex_WITHOUTPOTFLAG(ByVal row As DataRow, ByVal fieldName As String) As Integer
        Return (CInt(Val(FieldText(row, fieldName))) And &HFF00) \ 256
    End Function

    ''' <summary>
    ''' ELF variable type codes (CommonModuleAC.ELFVarTypeS): only SIGNED is signed.
    ''' </summary>
    Public Function IsELFVarSigned(ByVal ELFVarType As Byte) As Boolean
        Return ELFVarType = CommonModuleAC.ELFVarTypeS.SIGNED
    End Function

    Private Shared Function FlagOf(ByVal row As DataRow, ByVal fieldName As String) As Boolean
        Return row.Table.Columns.Contains(fieldName) AndAlso Not IsDBNull(row(fieldName)) AndAlso CBool(row(fieldName))
    End Function

    Private Shared Function ByteOf(ByVal row As DataRow, ByVal fieldName As String) As Byte
        Return CByte(CInt(Val(FieldText(row, fieldName))) And &HFF)
    End Function

    ''' <summary>
    ''' Scaling named by the row's scaling column, or the identity when it has none.
    ''' </summary>
    Private Function ScalingOf(ByVal row As DataRow, ByVal dataSet As DataSet, ByVal scalingField As String) As ScaleConverter
        Dim scaling As ScaleConverter = Nothing
        If dataSet.Tables.Contains("CalibrationScalings") AndAlso row.Table.Columns.Contains(scalingField) AndAlso FieldText(row, scalingField) <> "" Then
            If EvneZa.GetScalingParameters(row, dataSet.Tables("CalibrationScalings"), scalingField, scaling) Then Return scaling
        End If
        Return New ScaleConverter(1, 0, 1, 0, 1, 0, 1, 0, 0, 0, 0)
    End Function

    ''' <summary>
    ''' Writes minField and maxField with the engineering range the row's raw size reaches through
    ''' its scaling; changed becomes True when a value differs.
    ''' </summary>
    Private Sub SetMinMax(ByVal row As DataRow, ByVal dataSet As DataSet, ByVal scalingField As String, ByVal bytes As Integer, ByVal signed As Boolean, ByVal float As Boolean, ByVal minField As String, ByVal maxField As String, ByRef changed As Boolean)
        If Not (row.Table.Columns.Contains(minField) And row.Table.Columns.Contains(maxField)) Then Return
        Dim minimo As Double = Val(FieldText(row, minField))
        Dim massimo As Double = Val(FieldText(row, maxField))
        EvneZa.MinMaxIngCalcolato(ScalingOf(row, dataSet, scalingField), bytes, 0, signed, float, minimo, massimo)
        If IsDBNull(row(minField)) OrElse CDbl(row(minField)) <> minimo Then row(minField) = minimo : changed = True
        If IsDBNull(row(maxField)) OrElse CDbl(row(maxField)) <> massimo Then row(maxField) = massimo : changed = True
    End Sub

    ''' <summary>
    ''' Min and Max of a channel from its element size, sign, type and scaling.
    ''' </summary>
    Public Sub RicalcolaMinEMaxInRigaCanale(ByVal elfOrientedIn As Boolean, ByVal row As DataRow, ByVal dataSet As DataSet, ByRef changed As Boolean)
        Dim bytes As Integer = CInt(Val(FieldText(row, If(row.Table.Columns.Contains("NByteSingleValue"), "NByteSingleValue", "NByte"))))
        Dim signed As Boolean = FlagOf(row, "Signed") Or EvneZa.IsSigned(CInt(Val(FieldText(row, "Type"))) And &HFF00)
        SetMinMax(row, dataSet, "Channel_ScalingID", bytes, signed, EvneZa.IsFloat(ByteOf(row, "ELFVarType")), "Min", "Max", changed)
    End Sub

    ''' <summary>
    ''' A virtual channel has no raw size of its own: its range is the range of its scaling over
    ''' the size it declares, when it declares one.
    ''' </summary>
    Public Sub RicalcolaMinEMaxInRigaCanaleVirtuale(ByVal elfOrientedIn As Boolean, ByVal row As DataRow, ByVal dataSet As DataSet, ByRef changed As Boolean)
        Dim bytes As Integer = CInt(Val(FieldText(row, "NByte")))
        If bytes <= 0 Then Return
        SetMinMax(row, dataSet, "Channel_ScalingID", bytes, FlagOf(row, "Signed"), False, "Min", "Max", changed)
    End Sub

    ''' <summary>
    ''' A channel without a valid display format gets the default one of its type and size.
    ''' </summary>
    Public Sub RicalcolaFormatoInRigaCanale(ByVal elfOrientedIn As Boolean, ByVal row As DataRow, ByRef changed As Boolean, ByVal isCalibrationVariable As Boolean)
        If Not row.Table.Columns.Contains("Format") Then Return
        Dim format As String = FieldText(row, "Format")
        If format <> "" AndAlso StringModule.FormatoCorretto(format) Then Return
        Dim bytes As Integer = CInt(Val(FieldText(row, If(row.Table.Columns.Contains("NByteSingleValue"), "NByteSingleValue", "NByte"))))
        row("Format") = EvneZa.DeterminaFormatDefault(ByteOf(row, "ELFVarType"), CInt(Val(FieldText(row, "Type"))) And &HFF00, bytes)
        changed = True
    End Sub

    ''' <summary>
    ''' A calibration value without a valid Var_Format gets the default one of its type and size.
    ''' </summary>
    Public Sub RicalcolaFormatoInRigaCalibrationValue(ByVal elfOrientedIn As Boolean, ByVal row As DataRow, ByRef changed As Boolean, ByVal forceDefault As Boolean)
        If Not row.Table.Columns.Contains("Var_Format") Then Return
        Dim format As String = FieldText(row, "Var_Format")
        If Not forceDefault AndAlso format <> "" AndAlso StringModule.FormatoCorretto(format) Then Return
        Dim newFormat As String = EvneZa.DeterminaFormatDefaultVarCalibrazione(CInt(Val(FieldText(row, "Type"))), ByteOf(row, "ELFVarType"), CInt(Val(FieldText(row, "NByteSingleValue"))))
        If newFormat <> format Then row("Var_Format") = newFormat : changed = True
    End Sub

    Public Sub GetCalibrationVariableSignedAndFloatAttributes(ByVal row As DataRow, ByRef notSigned As Boolean, ByRef isFloat As Boolean)
        notSigned = Not FlagOf(row, "Signed")
        isFloat = EvneZa.IsFloat(ByteOf(row, "ELFVarType"))
    End Sub

    ''' <summary>
    ''' A calibration variable gets a representation it can show (hexadecimal for strings and
    ''' checksums is left as it is) and its Var_Min/Var_Max from size, sign and scaling.
    ''' </summary>
    Public Sub CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(ByVal row As DataRow)
        If row Is Nothing OrElse Not row.Table.Columns.Contains("Var_Min") Then Return
        Dim notSigned, isFloat As Boolean
        GetCalibrationVariableSignedAndFloatAttributes(row, notSigned, isFloat)
        Dim changed As Boolean = False
        If row.Table.Columns.Contains("Var_RepresentationType") AndAlso IsDBNull(row("Var_RepresentationType")) Then row("Var_RepresentationType") = 0 : changed = True
        If Not ZenbeDor.RowUsesFormula(row, "Var_") Then
            SetMinMax(row, DeviceDataSet, "Var_ScalingID", CInt(Val(FieldText(row, "NByteSingleValue"))), Not notSigned, isFloat, "Var_Min", "Var_Max", changed)
        End If
        If changed Then LogicallyDeclaredChangeFlag = True
    End Sub

    ''' <summary>
    ''' Checks min/max of every channel and calibration variable.
    ''' </summary>
    Public Sub VerificaMinimiEMassimi_CanaliECalibrazioni()
        Dim changed As Boolean = False
        For Each row As DataRow In DeviceDataSet.Tables("Channels").Rows
            If row.RowState <> DataRowState.Deleted Then RicalcolaMinEMaxInRigaCanale(ElfOriented, row, DeviceDataSet, changed)
        Next
        For Each tableName As String In {"CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
            If Not DeviceDataSet.Tables.Contains(tableName) Then Continue For
            For Each row As DataRow In DeviceDataSet.Tables(tableName).Rows
                If row.RowState <> DataRowState.Deleted Then CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(row)
            Next
        Next
        If changed Then LogicallyDeclaredChangeFlag = True
    End Sub

    ''' <summary>
    ''' Recomputes format and range of one channel. The logger keeps at most two bytes.
    ''' </summary>
    Public Sub RiesaminaContenutoCampiChannelsPerUnaRiga(ByVal elfOrientedIn As Boolean, ByVal userInteraction As Boolean, ByVal row As DataRow, ByRef changed As Boolean)
        If row.RowState = DataRowState.Deleted Then Return
        RicalcolaFormatoInRigaCanale(elfOrientedIn, row, changed, False)
        RicalcolaMinEMaxInRigaCanale(elfOrientedIn, row, DeviceDataSet, changed)
        ControlloLoggerNBytes(row, changed)
    End Sub

    Public Sub RiesaminaContenutoCampiChannels(ByVal elfOrientedIn As Boolean, ByVal userInteraction As Boolean)
        Dim changed As Boolean = False
        For Each row As DataRow In DeviceDataSet.Tables("Channels").Rows
            RiesaminaContenutoCampiChannelsPerUnaRiga(elfOrientedIn, userInteraction, row, changed)
        Next
        RecordContentChange(changed, "Channels")
    End Sub

    Public Sub RiesaminaContenutoCampiVirtualChannelsPerUnaRiga(ByVal elfOrientedIn As Boolean, ByVal row As DataRow, ByRef changed As Boolean)
        If row.RowState = DataRowState.Deleted Then Return
        RicalcolaFormatoInRigaCanale(elfOrientedIn, row, changed, False)
        RicalcolaMinEMaxInRigaCanaleVirtuale(elfOrientedIn, row, DeviceDataSet, changed)
    End Sub

    Public Sub RiesaminaContenutoCampiVirtualChannels(ByVal elfOrientedIn As Boolean)
        If Not DeviceDataSet.Tables.Contains("VirtualChannels") Then Return
        Dim changed As Boolean = False
        For Each row As DataRow In DeviceDataSet.Tables("VirtualChannels").Rows
            RiesaminaContenutoCampiVirtualChannelsPerUnaRiga(elfOrientedIn, row, changed)
        Next
        RecordContentChange(changed, "VirtualChannels")
    End Sub

    Private Sub RecordContentChange(ByVal changed As Boolean, ByVal what As String)
        If Not changed Then Return
        LogicallyDeclaredChangeFlag = True
        ModificaInizialeContenuto = True
        ModificaInizialeContenuto_string &= vbCrLf & what
    End Sub

    ''' <summary>
    ''' The logger samples at most two bytes of a channel (the histogram size).
    ''' </summary>
    Public Sub ControlloLoggerNBytes(ByVal row As DataRow, ByRef changed As Boolean)
        If Not row.Table.Columns.Contains("LoggerNBytes") Then Return
        Dim bytes As Integer = Math.Min(CInt(Val(FieldText(row, "NByteSingleValue"))), 2)
        If FieldText(row, "LoggerNBytes") <> CStr(bytes) Then row("LoggerNBytes") = bytes : changed = True
    End Sub

    ''' <summary>
    ''' A string calibration value (STRINGA) is read byte by byte in hexadecimal.
    ''' </summary>
    Public Sub CalibrationValue_VerificaFormatoStringhe(ByVal row As DataRow)
        If CInt(Val(FieldText(row, "Type"))) <> LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.STRINGA Then Return
        Dim changed As Boolean = False
        If row.Table.Columns.Contains("NByteSingleValue") AndAlso FieldText(row, "NByteSingleValue") <> "1" Then row("NByteSingleValue") = 1 : changed = True
        If row.Table.Columns.Contains("ASCII") AndAlso Not FlagOf(row, "ASCII") Then row("ASCII") = True : changed = True
        RecordContentChange(changed, row.Table.TableName & "  " & FieldText(row, "FactoryName"))
    End Sub

    ''' <summary>
    ''' Only arrays use the whole space of the symbol (UseMaxSize).
    ''' </summary>
    Public Sub CalibrationValue_VerificaUseMaxSize(ByVal row As DataRow)
        If Not row.Table.Columns.Contains("UseMaxSize") Then Return
        If FlagOf(row, "UseMaxSize") AndAlso Not FlagOf(row, "IsArray") Then
            row("UseMaxSize") = False
            RecordContentChange(True, row.Table.TableName & "  " & FieldText(row, "FactoryName"))
        End If
    End Sub

    ''' <summary>
    ''' IsArray follows the sizes: more than one element makes an array.
    ''' </summary>
    Public Sub VerificaIsArray(ByVal row As DataRow)
        Dim elementSize As Integer = CInt(Val(FieldText(row, "NByteSingleValue")))
        Dim isArray As Boolean = elementSize > 0 AndAlso CInt(Val(FieldText(row, "NByte"))) > elementSize
        If FlagOf(row, "IsArray") <> isArray Then row("IsArray") = isArray
    End Sub

    ''' <summary>
    ''' The size is a whole number of elements, and not zero.
    ''' </summary>
    Public Function SizeArrayValida(ByVal row As DataRow) As Boolean
        Dim total As Integer = CInt(Val(FieldText(row, "NByte")))
        Dim elementSize As Integer = CInt(Val(FieldText(row, "NByteSingleValue")))
        If total <= 0 Then Return False
        If elementSize <= 0 Then Return True
        Return total Mod elementSize = 0
    End Function

    ''' <summary>
    ''' Source module name as stored: file name only, without folders.
    ''' </summary>
    Public Function CleanModule(ByVal moduleName As String) As String
        Dim name As String = StringaNonNull(moduleName)
        Dim slash As Integer = Math.Max(name.LastIndexOf("/"c), name.LastIndexOf("\"c))
        Return name.Substring(slash + 1)
    End Function

    Public Function GetBpCount(ByVal row As DataRow, ByVal prefix As String) As Integer
        Return CInt(Val(FieldText(row, prefix & "Count")))
    End Function

    ''' <summary>
    ''' Bytes an array takes: its values, its own breakpoints (none for shared-axis and no-axis
    ''' types; start and step when equispaced) and the breakpoint counts (one byte for byte types,
    ''' two for word types). A shared axis is its count and its points.
    ''' </summary>
    Public Function DbCalculatedOverallSize(ByVal bp1Count As Integer, ByVal bp2Count As Integer, ByVal bp3Flag As Integer, ByVal NByteSingleValue As Integer, ByVal EquiSpaced As Boolean, ByVal typeCode As Integer) As Integer
        Dim countSize As Integer
        Select Case typeCode
            Case 2, 3, 7, 8, 60 : countSize = 1
            Case 4, 5, 61 : countSize = 2
            Case Else : countSize = 0
        End Select
        If typeCode = 60 Or typeCode = 61 Then Return countSize + bp1Count * NByteSingleValue
        Dim axes As Integer = If(bp2Count > 0, 2, 1) + bp3Flag
        Dim values As Integer = bp1Count * Math.Max(bp2Count, 1) * NByteSingleValue
        If typeCode >= 62 Then Return values
        If EquiSpaced Then Return values + axes * (countSize + 2 * NByteSingleValue)
        Return values + axes * countSize + (bp1Count + bp2Count) * NByteSingleValue
    End Function

    ''' <summary>
    ''' An address field holds a number (an address, or a size with valoreDimensione), a channel
    ''' (FactoryName, or "*" and a TabAdr) or, with parametroInCalibrazione, a calibration value.
    ''' With restituisciCanale the channel named is returned in descrizione ("" for a number).
    ''' </summary>
    Public Function IndirizzoLegale(ByVal valore As String, Optional ByVal abilitaLabelIndirizzo As Boolean = False, Optional ByVal parametroInCalibrazione As Boolean = False,
                                    Optional ByVal applicaColoreSfondoGiallo As Boolean = False, Optional ByVal valoreDimensione As Boolean = False,
                                    Optional ByVal restituisciCanale As Boolean = False, Optional ByRef descrizione As String = "") As Boolean
        Dim testo As String = Trim(StringaNonNull(valore))
        descrizione = ""
        If testo = "" Then Return False
        Dim numberError As Boolean
        Dim number As Double = ValTollerante_BinEsaDecSeparatori(testo, numberError)
        ' A channel written *n is no number (the converter gives 0 for it).
        If testo.StartsWith("*") Then numberError = True
        If Not numberError Then Return number >= 0 And (Not valoreDimensione Or number = Math.Floor(number))
        If valoreDimensione And Not parametroInCalibrazione Then Return False
        Dim found As Boolean
        If testo.StartsWith("*") Then
            found = DeviceDataSet.Tables("Channels").Columns.Contains("TabAdr") AndAlso
                DeviceDataSet.Tables("Channels").Select("TabAdr = " & CInt(Val(testo.Substring(1)))).Length > 0
        Else
            Dim filter As String = "FactoryName = '" & Replace(testo, "'", "''") & "'"
            found = DeviceDataSet.Tables("Channels").Select(filter).Length > 0 OrElse
                (parametroInCalibrazione AndAlso DeviceDataSet.Tables.Contains("CalibrationValues") AndAlso DeviceDataSet.Tables("CalibrationValues").Select(filter).Length > 0)
        End If
        If found And restituisciCanale Then descrizione = testo
        Return found
    End Function

    ''' <summary>
    ''' An ID field names a row that does not exist (an empty ID is no error).
    ''' </summary>
    Public Function CheckIfThereIsAnErrorBecauseIDDoesNotExist(ByVal tableName As String, ByVal idField As String, ByVal id As Object) As Boolean
        Dim text As String = Trim(StringaNonNull(id))
        If text = "" Then Return False
        If Not DeviceDataSet.Tables.Contains(tableName) Then Return True
        Return DeviceDataSet.Tables(tableName).Select(idField & " = '" & Replace(text, "'", "''") & "'").Length = 0
    End Function

    ''' <summary>
    ''' Adds a row with the given fields, unless idField is given and a row with that ID exists.
    ''' A field whose content is a list is joined with its separator.
    ''' </summary>
    Public Function InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists(ByVal tableName As String, ByVal idField As String, ByVal idType As TypeCode, ByVal idValue As Object, ByVal fields As ZenbeDor.FieldToAdd) As Boolean
        Dim table As DataTable = DeviceDataSet.Tables(tableName)
        If idField <> "" Then
            Dim literal As String = If(idType = TypeCode.String, "'" & Replace(StringaNonNull(idValue), "'", "''") & "'", StringaNonNull(idValue))
            If table.Select(idField & " = " & literal).Length > 0 Then Return False
        End If
        Dim row As DataRow = table.NewRow()
        If idField <> "" Then row(idField) = idValue
        For Each field As ZenbeDor.DaAggiungereType In fields.Fields
            If Not table.Columns.Contains(field.id) Then Continue For
            Dim content As Object = field.content
            If field.separator <> "" AndAlso TypeOf content Is IEnumerable AndAlso Not TypeOf content Is String Then
                content = String.Join(field.separator, CType(content, IEnumerable).Cast(Of Object)())
            End If
            row(field.id) = If(content, DBNull.Value)
        Next
        table.Rows.Add(row)
        LogicallyDeclaredChangeFlag = True
        Return True
    End Function

    ''' <summary>
    ''' ID of the scaling that leaves values unchanged, added when missing.
    ''' </summary>
    Public Function GetIdentityScaling() As String
        Return ECTDeviceItemsManagement.ReturnExistingScalingIdOrCreateNewOne(Me, "", "", 0, 0, 0, 1, 1, 0, 0, 1)
    End Function

    ''' <summary>
    ''' Two rows of a table with the same ID: the later ones get the first free ID with a numeric
    ''' suffix.
    ''' </summary>
    Public Sub CheckTabellaIdMultipli()
        For Each table As DataTable In DeviceDataSet.Tables
            If Not table.Columns.Contains("ID") Or table.Columns.Contains("CalibrationTypeID") Then Continue For
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim id As String = FieldText(row, "ID")
                If seen.Add(id) Then Continue For
                Dim n As Integer = 1
                Do While seen.Contains(id & "_" & n)
                    n += 1
                Loop
                row("ID") = id & "_" & n
                seen.Add(id & "_" & n)
                RecordContentChange(True, table.TableName & "  ID " & id)
            Next
        Next
    End Sub

End Class
End Namespace
