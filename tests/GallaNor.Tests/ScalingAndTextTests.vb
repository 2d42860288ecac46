' Each fact drives one helper with known input and checks the exact value it returns, with the
' scaling numbers worked by hand. The menu and temporary-file facts first set a registry value to
' a fresh temporary folder, where the code under test then reads and writes, and delete that
' folder afterwards. The cipher facts build ciphertext with a local helper that calls the class's
' private Encipher, then decrypt it through the public methods.
Imports System.Data
Imports System.Text
Imports GallaNor
Imports Microsoft.Win32

Public Class ScalingAndTextTests

    <Fact>
    Public Sub SignedValueIsScaledBothWays()
        ' eng = raw * 0.5 - 40
        Dim scaling As New ScaleConverter(0.5, -40, 0, 1)
        ' Unsigned, raw 200 gives 200 × 0.5 − 40 = 60.
        Assert.Equal(60.0, scaling.BintoingDouble_X(200, 1, False))
        ' Signed, the byte 200 reads as 200 − 256 = −56, and −56 × 0.5 − 40 = −68.
        Assert.Equal(-68.0, scaling.BintoingDouble_X(200, 1, True))
        Assert.Equal(200UL, scaling.Ingtobin_X(60.0, 1, False))
        ' past the top of one byte the raw value is held at the limit and the caller told so
        Dim clipped As Boolean
        ' (1000 + 40) / 0.5 = 2080 is beyond 255, so 255 is returned and clipped is set.
        Assert.Equal(255UL, scaling.Ingtobin_X(1000.0, 1, False, clipped))
        Assert.True(clipped)
    End Sub

    <Fact>
    Public Sub FormulaScalingUsesItsVariablesAndTheRawRange()
        Dim variables As New Dictionary(Of String, CalibrationValueStructureAndContent) From {{"K", New CalibrationValueStructureAndContent With {.Value = 2}}}
        Dim minEdit, maxEdit As Double, scaling As ScaleConverter = Nothing
        ' {K} takes the variable's value 2 and #B the raw value, so with one byte the edit range
        ' runs from 2 × 0 + 10 = 10 to 2 × 255 + 10 = 520.
        Assert.True(EvneZa.GetFormulaScaling("{K}*#B+10", variables, 1, minEdit, maxEdit, scaling))
        Assert.Equal(10.0, minEdit)
        Assert.Equal(520.0, maxEdit)
        Assert.Equal(520.0, scaling.BintoingDouble_X(255, 1, False))
        ' a variable the device does not hold
        Assert.False(EvneZa.GetFormulaScaling("{X}*#B", variables, 1, minEdit, maxEdit, scaling))
    End Sub

    <Fact>
    Public Sub FormulaCheckTellsParsableNumericFormulas()
        Dim parsable, numeric As Boolean, errors As List(Of String) = Nothing
        Assert.True(ECTCalibrationMethods.CheckWhetherFormulaIsCorrect("(1+2)*3/4", parsable, errors, numeric))
        Assert.Empty(errors)
        ' The letter x is refused as a character not allowed, giving exactly one error text.
        Assert.False(ECTCalibrationMethods.CheckWhetherFormulaIsCorrect("2*x", parsable, errors, numeric))
        Assert.False(parsable)
        Assert.Equal("The formula contains unauthorized characters.", Assert.Single(errors))
        Assert.False(ECTCalibrationMethods.CheckWhetherFormulaIsCorrect("(1+2", parsable, errors, numeric))
        Assert.False(parsable)
        Assert.NotEmpty(errors)
    End Sub

    <Fact>
    Public Sub EvaluatorUsesTheFunctionLibrary()
        Dim errors As New List(Of String)
        ' 3 > 2 holds, so Ifn takes its second argument, Round(4.6) = 5, and the error list stays
        ' empty.
        Dim result = New Evaluator().Eval("Ifn(3 > 2, Round(4.6), 0)", errors)
        Assert.Equal(New List(Of String), errors)
        Assert.Equal(5.0, result)
        Assert.Equal("Ab", New Evaluator().Eval("WCase(""aB"")", errors))
        Assert.Empty(errors)
    End Sub

    <Fact>
    Public Sub MenuFileIsReadFromTheLanguageFolder()
        ' A fresh folder with a lang subfolder stands as the install folder; the registry value
        ' below points the menu code at it.
        Dim install = Path.Combine(Path.GetTempPath(), "gn" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(install, "lang"))
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", install)
        Try
            Dim menu As New DataSet("Menu")
            Dim table = menu.Tables.Add("frmMain")
            table.Columns.Add("ID") : table.Columns.Add("ENG") : table.Columns.Add("ITA")
            table.Rows.Add("OPEN", "Open %s", "Apri %s")
            EvneZa.SalvaMenuInXML("MainMenu", menu)

            Dim read As New DataSet
            Assert.True(EvneZa.CaricaFileMenu("MainMenu", read))
            Assert.Equal("Apri file.bin", EvneZa.VoceDiDatabaseMenu(read, "frmMain", "OPEN", "ITA", {"file.bin"}))
            Assert.Equal("Open %s", EvneZa.MenuTableCurrentLanguageAsDictionary(read, "frmMain", "ENG")("OPEN"))
            Assert.Equal("", EvneZa.VoceDiDatabaseMenu(read, "frmMain", "CLOSE", "ITA"))
            ' a file that is no DataSet is refused
            File.WriteAllText(Path.Combine(install, "lang", "Broken.SDBX"), "not xml")
            ' Broken.SDBX is written where the menu files go, so the refusal comes from its
            ' content.
            Assert.False(EvneZa.CaricaFileMenu("Broken", New DataSet))
        Finally
            Directory.Delete(install, True)
        End Try
    End Sub

    <Fact>
    Public Sub TripleRoundTripsTextAndBuffers()
        ' A second instance with the same key must restore the text, so decryption does not rest
        ' on state kept in the first instance.
        Dim cipher As New Triple("a key")
        Dim secret = cipher.EncryptData("Calibration 42")
        Assert.NotEqual("Calibration 42", secret)
        Assert.Equal("Calibration 42", New Triple("a key").DecryptData(secret))
        Assert.Equal(New Byte() {1, 2, 3, 250}, cipher.DecryptBuffer(cipher.EncryptBuffer({1, 2, 3, 250})))
        ' the wrong key gives no text
        Assert.Equal("", New Triple("other key").DecryptData(secret))
    End Sub

    ' The class's own cipher (its private Encipher) run forward with the chaining DimmiByte undoes:
    ' each block is enciphered after XOR with the previous cipher block.
    Private Shared Function BlowfishEncrypt(bf As BlowFishEncryptionWith1252Encoding, plain As Byte()) As Byte()
        ' Encipher is private, so it is fetched by reflection as an instance method.
        Dim encipher = GetType(BlowFishEncryptionWith1252Encoding).GetMethod("Encipher", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' data is a copy of plain; l and r hold the previous cipher block, zero before the first,
        ' and the length must be whole 8-byte blocks.
        Dim data = plain.ToArray(), l As Integer = 0, r As Integer = 0
        For h = 0 To data.Length - 1 Step 8
            ' Each 4-byte half is reversed before BitConverter reads it, giving a big-endian word
            ' on a little-endian machine, then XORed with the previous cipher half.
            Dim words() As Object = {BitConverter.ToInt32(data.Skip(h).Take(4).Reverse().ToArray(), 0) Xor l,
                                     BitConverter.ToInt32(data.Skip(h + 4).Take(4).Reverse().ToArray(), 0) Xor r}
            ' The enciphered halves are read back from the arguments array and kept as the chain
            ' for the next block.
            encipher.Invoke(bf, words)
            l = CInt(words(0)) : r = CInt(words(1))
            Array.Copy(BitConverter.GetBytes(l).Reverse().ToArray(), 0, data, h, 4)
            Array.Copy(BitConverter.GetBytes(r).Reverse().ToArray(), 0, data, h + 4, 4)
        Next
        Return data
    End Function

    <Fact>
    Public Sub BlowfishRoundTripsAndRefusesBadBuffers()
        Dim bf As New BlowFishEncryptionWith1252Encoding With {.ASCIICheev = "a key"}
        ' 8 bytes of salt, the length, the text, padding to whole blocks
        Dim text = Encoding.GetEncoding(1252).GetBytes("Zündung")
        ' 8 + 4 + 7 + 5 = 24 bytes, three blocks, since in code page 1252 ü is one byte.
        Dim plain = New Byte(7) {}.Concat(BitConverter.GetBytes(text.Length)).Concat(text).Concat(New Byte(4) {}).ToArray()
        Dim data = BlowfishEncrypt(bf, plain)
        Assert.NotEqual(plain, data)
        ' DimmiByte leaves in data only the text bytes, as the next assert reads.
        Assert.True(New BlowFishEncryptionWith1252Encoding().DimmiByte(data, "a key"))
        Assert.Equal("Zündung", Encoding.GetEncoding(1252).GetString(data))
        ' another key gives no valid length
        Dim other = BlowfishEncrypt(bf, plain)
        ' Decrypting with the wrong key yields a length that fails its check.
        Assert.False(New BlowFishEncryptionWith1252Encoding().DimmiByte(other, "other key"))
        ' fewer than two blocks is refused untouched
        Dim shortData As Byte() = {1, 2, 3, 4, 5, 6, 7, 8}
        Assert.False(New BlowFishEncryptionWith1252Encoding().DimmiByte(shortData, "k"))
        Assert.Equal(New Byte() {1, 2, 3, 4, 5, 6, 7, 8}, shortData)
    End Sub

    <Fact>
    Public Sub ScalingClampsBelowTheSignedMinimumAndInvertsTheOuterStage()
        ' eng = raw * 0.5 - 40: -120 needs raw -160, below the one-byte minimum -128
        Dim clipped As Boolean
        ' (−120 + 40) / 0.5 = −160 is held at −128, whose one-byte form is 0x80, 128 unsigned.
        Assert.Equal(128UL, New ScaleConverter(0.5, -40, 0, 1).Ingtobin_X(-120.0, 1, True, clipped))
        Assert.True(clipped)
        ' eng = raw / (raw + 1) * 10: 8 is raw 4, and 1 is raw 0.11, a plain value
        Dim scaling As New ScaleConverter(1, 0, 1, 1, 10, 0)
        ' 8 / 10 = 0.8, and raw / (raw + 1) = 0.8 gives raw = 0.8 / 0.2 = 4.
        Assert.Equal(4UL, scaling.Ingtobin_X(8.0, 1, False, clipped))
        Assert.Equal(0UL, scaling.Ingtobin_X(1.0, 1, False, clipped))
        Assert.False(clipped)
    End Sub

    <Fact>
    Public Sub BlowfishIsKeyedAgainAndReadsHexText()
        ' a text of 7 characters (UTF-16, as DimmiStringa takes it) in whole blocks
        Dim text = Encoding.Unicode.GetBytes("Zündung")
        Dim plain = New Byte(7) {}.Concat(BitConverter.GetBytes(text.Length)).Concat(text).Concat(New Byte(5) {}).ToArray()
        ' Enciphered under other key and written as hex digits, BitConverter's dashes removed.
        Dim hex = BitConverter.ToString(BlowfishEncrypt(New BlowFishEncryptionWith1252Encoding With {.ASCIICheev = "other key"}, plain)).Replace("-", "")
        ' the same instance used first with another key
        Dim bf As New BlowFishEncryptionWith1252Encoding With {.ASCIICheev = "a key"}
        ' The key passed to DimmiStringa, not the one set earlier, decrypts the hex text.
        Assert.Equal("Zündung", bf.DimmiStringa(hex, "other key", True))
    End Sub

    <Fact>
    Public Sub HybridDataKeepsAProtectedTemporaryFile()
        Dim install = Path.Combine(Path.GetTempPath(), "gn" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(install)
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", install)
        Dim name As String
        ' Filename(True, "bin") writes the bytes to a .bin file starting with the marker checked
        ' below; a new HybridData reads the same three bytes back.
        Using buffer As New HybridData(New Byte() {9, 8, 7})
            name = buffer.Filename(True, "bin")
            Assert.Equal(".bin", Path.GetExtension(name))
            Assert.StartsWith("ENCRYPTED by ELVENOLibCrypt.dll", File.ReadAllText(name, Encoding.ASCII))
            Assert.Equal(New Byte() {9, 8, 7}, New HybridData(name).Buffer)
        End Using
        Assert.False(File.Exists(name))
        ' a file that can't be read gives an empty buffer and the error
        Dim missing As New HybridData(Path.Combine(install, "none.bin"))
        Assert.Empty(missing.Buffer)
        Directory.Delete(install, True)
    End Sub

End Class
