''' <summary>
''' Each test calls CheckSum.CalculateCheckSum through Calc, which returns Nothing on failure, and
''' checks the listing of registered types, a plain sum, a masked sum, a CRC and the error codes.
''' </summary>
Public Class CheckSumTests

    ''' <summary>
    ''' Calc returns the bytes only when CalculateCheckSum returns True; err still carries the code,
    ''' so error tests pair an Assert.Null with it.
    ''' </summary>
    Private Shared Function Calc(type As CheckSum.SolteViaSumTypeId, buffer As Byte(), last As Integer, ByRef err As Integer) As Byte()
        Dim result As Byte() = Nothing
        Dim ok = New CheckSum().CalculateCheckSum(type, buffer, last, result, err)
        Return If(ok, result, Nothing)
    End Function

    <Fact>
    Public Sub ListsTheRegisteredTypes()
        Dim types As CheckSum.CheckSumType() = Nothing
        Dim n = New CheckSum().GetCheckSumTypes(types)
        ' The returned count must equal the length of the filled array.
        Assert.Equal(n, types.Length)
        Assert.Contains(types, Function(t) t.Type = CheckSum.SolteViaSumTypeId.Checksum16_CCITT_1021)
    End Sub

    <Fact>
    Public Sub StandardSum_IsLittleEndianAndStopsAtTheExcludedIndex()
        Dim err As Integer
        ' FF + FF + 01 = 1FF; the last byte is excluded
        Assert.Equal(New Byte() {&HFF, &H1}, Calc(CheckSum.SolteViaSumTypeId.ELVENOStandard, {&HFF, &HFF, &H1, &H50}, 3, err))
        Assert.Equal(CheckSum.NO_ERROR, err)
    End Sub

    <Fact>
    Public Sub SumXor5AA5_AppliesTheMaskAfterTheSum()
        Dim err As Integer
        ' FF + FF + 01 = 01FF, and 01FF Xor 5AA5 = 5B5A, stored low byte first as {5A, 5B}.
        Assert.Equal(New Byte() {&H5A, &H5B}, Calc(CheckSum.SolteViaSumTypeId.Checksum16_M1_Piaggio, {&HFF, &HFF, &H1}, 3, err))
    End Sub

    <Fact>
    Public Sub Crc16Ccitt_OfTheStandardCheckString()
        Dim err As Integer
        ' CRC-16/CCITT-FALSE of "123456789" is 29B1
        Dim data = Text.Encoding.ASCII.GetBytes("123456789")
        Assert.Equal(New Byte() {&HB1, &H29}, Calc(CheckSum.SolteViaSumTypeId.Checksum16_CCITT_1021, data, data.Length, err))
    End Sub

    <Fact>
    Public Sub ErrorCodes()
        Dim err As Integer
        ' An unregistered type number gives TYPE_DOES_NOT_EXIST; a Nothing buffer with a valid
        ' type gives ERROR_WHILE_CALCULATING_CHECKSUM.
        Assert.Null(Calc(CType(99, CheckSum.SolteViaSumTypeId), {1}, 1, err))
        Assert.Equal(CheckSum.TYPE_DOES_NOT_EXIST, err)
        Assert.Null(Calc(CheckSum.SolteViaSumTypeId.ELVENOStandard, Nothing, 1, err))
        Assert.Equal(CheckSum.ERROR_WHILE_CALCULATING_CHECKSUM, err)
    End Sub

End Class
