' Pins the library's conversions of numeric text: hex and binary parsing and formatting, a
' tolerant number reader, and plain-digit "MAX" formatting. It also covers decimal addresses
' beyond Long, a suffix cleaner and two DataSet helpers. Each assertion is a worked input with its
' expected output. A change to any converter fails on one line. VersionTests compares versions
' with and without the revision part.
Imports System.Data
Imports LandaVik

Public Class StringAndDataTests

    <Fact>
    Public Sub HexAndBinaryStringsAreParsedAndFormatted()
        ' The 0x prefix and the h suffix are taken in either case, text in parentheses is ignored,
        ' and plain "12" gives 0 instead of being read as hex.
        Assert.Equal(31UL, ValEsa("0x1F"))
        Assert.Equal(31UL, ValEsa("1fh"))
        Assert.Equal(255UL, ValEsa("0xFF(comment)"))
        Assert.Equal(0UL, ValEsa("12"))
        ' The dot splits the bits into fours, 1010 giving A and 0011 giving 3; with seven bits, as
        ' in "1010.011b", the result is empty.
        Assert.Equal("A3", BIN_TO_ESA("1010.0011b"))
        ' Two bits give 3, possibly padded with zeros, hence the TrimStart.
        Assert.Equal("3", BIN_TO_ESA("11b").TrimStart("0"c))
        Assert.Equal("", BIN_TO_ESA("1010.011b"))
        ' The reverse form is eight bits in two groups of four with a trailing b.
        Assert.Equal("1010.0011b", BIN_FROM_HEX("0xA3"))
        Assert.Equal("1F", HEX_From_Dec(31UL))
        Assert.Equal("0", HEX_From_Dec(0UL))
    End Sub

    <Fact>
    Public Sub TolerantValueTakesBinaryHexAndDecimalWithComma()
        Dim err As Boolean
        ' Suffix b, prefix 0x and a comma decimal separator are each accepted, and err stays False
        ' for all three.
        Assert.Equal(10.0, ValTollerante_BinEsaDecSeparatori("1010b", err))
        Assert.Equal(16.0, ValTollerante_BinEsaDecSeparatori("0x10", err))
        Assert.Equal(2.5, ValTollerante_BinEsaDecSeparatori("2,5", err))
        Assert.False(err)
        ' Non-numeric text gives 0 without setting err; only Nothing sets it.
        Assert.Equal(0.0, ValVirgoleDouble("abc", err))
        Assert.False(err)
        ValVirgoleDouble(Nothing, err)
        Assert.True(err)
    End Sub

    <Fact>
    Public Sub MaxFormatWritesSmallAndLargeValuesInFull()
        ' MAX writes plain digits with no exponent, even for values double formatting would show
        ' in E notation.
        Assert.Equal("0.00001", FORMATTA_VALORE(0.00001, "MAX"))
        Assert.Equal("-0.000015", FORMATTA_VALORE(-0.000015, "MAX"))
        Assert.Equal("100000000000000000000", FORMATTA_VALORE(1.0E+20, "MAX"))
    End Sub

    <Fact>
    Public Sub DecimalAddressAboveTheSignedRangeIsRead()
        Dim name As String = Nothing
        Dim address As ULong
        ' Twenty digits equal ULong.MaxValue, above Long.MaxValue, so the address must be parsed
        ' as unsigned.
        Assert.True(ECTDeviceFunctions.GetOfflineAddressFromContent("18446744073709551615", name, address))
        Assert.Equal(ULong.MaxValue, address)
    End Sub

    <Fact>
    Public Sub MultiDeviceSuffixIsRemoved()
        ' The part from # to the extension is dropped, and blank input gives an empty string.
        Assert.Equal("ABC.hex", CleanMultiDeviceSuffix("ABC#0x1F.hex"))
        Assert.Equal("", CleanMultiDeviceSuffix("  "))
    End Sub

    <Fact>
    Public Sub FormalFieldCheckFillsNullsAndAlterColumnTypeConverts()
        Dim ds As New DataSet
        Dim t = ds.Tables.Add("T")
        t.Columns.Add("S", GetType(String))
        t.Columns.Add("B", GetType(Boolean))
        t.Rows.Add(Nothing, Nothing)
        ' Each null becomes its column type's empty value: "" for String, False for Boolean.
        VerificaFormaleCampiDelleTabelleDelDataset(ds)
        Assert.Equal("", t.Rows(0)("S"))
        Assert.Equal(False, t.Rows(0)("B"))
        Dim n As New DataTable
        n.Columns.Add("A", GetType(String))
        n.Columns.Add("N", GetType(String))
        n.Rows.Add("a", "12")
        ' Values are converted to the new type, so "12" becomes 12, and a value that cannot
        ' convert, as below, throws.
        AlterColumnType(n, "N", GetType(Integer))
        Assert.Equal(GetType(Integer), n.Columns("N").DataType)
        Assert.Equal(12, n.Rows(0)("N"))
        Dim bad As New DataTable
        bad.Columns.Add("N", GetType(String))
        bad.Rows.Add("x")
        Assert.ThrowsAny(Of Exception)(Sub() AlterColumnType(bad, "N", GetType(Integer)))
    End Sub

End Class

Public Class VersionTests

    <Fact>
    Public Sub MainComparisonLeavesOutTheRevision()
        Dim program As New VersionModule.ECTVersion(4, 12, 459, 0)
        Dim device As New VersionModule.ECTVersion With {.Major = 4, .Minor = 12, .Build = 459, .Revision = 3}
        ' The _Main form compares only major, minor and build, so revision 0 against 3 still
        ' counts as greater or equal; the _COMPLETA forms include the revision.
        Assert.True(VersionModule.VersioneMaggioreOUguale_Main(program, device))
        Assert.False(VersionModule.VersioneMaggioreOUguale_COMPLETA(program, device))
        Assert.True(VersionModule.VersioneMinore_COMPLETA(program, device))
        Assert.False(VersionModule.VersioneMaggioreOUguale_Main(program, New VersionModule.ECTVersion(4, 13, 0, 0)))
        ' the old name reads a version text and compares as the new one
        Dim old As New VersionModule.BRISATIXVersion
        ' Build 460 is above 459, so the program compares as lower or equal.
        old.AssegnaDaStringa("4.12.460", ".")
        Assert.True(VersionModule.VersioneMinoreOUguale_COMPLETA(program, old))
    End Sub

End Class
