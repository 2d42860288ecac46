' Turns calibration data into display text and back, escapes text for HTML, and orders tree nodes
' for display. FormatRawValue reads a descriptor's representation code to choose between hex text,
' text produced from hex by BIN_FROM_HEX, or a scaled and formatted number. It looks up the
' calibration at the given index only to learn the device's byte order. ToBytesByWidth goes the
' other way, packing a number into a byte array of fixed width.
' LoadDescriptorNotesAndDefaultExtension reads the selected device's data into a DataSet before
' querying it. The two comparers build the same key from each node's Tag and "cname" cell and
' differ only in the sign of the result.
Namespace CalibrationGrid2
Partial Module CalibrationGridModule


    ''' <summary>
    ''' Letters and digits, as Char.IsLetterOrDigit sees them, are copied unchanged, including
    ''' accented and other non-ASCII letters. Every other character becomes a numeric reference
    ''' &amp;#n; with n taken from StringModule.ASCUnicode.
    ''' </summary>
    Public Function EncodeHtmlEntities(ByVal text As String) As String

        ' Nothing comes back as Nothing and the empty string as itself.
        If String.IsNullOrEmpty(text) Then
            Return text
        End If

        Dim builder As New Text.StringBuilder()

        For Each ch As Char In text
            If Char.IsLetterOrDigit(ch) Then
                builder.Append(ch)

            Else
                builder.Append(String.Format("&#{0};", LandaVik.StringModule.ASCUnicode(ch)))
            End If
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' The descriptor's representation code picks the path, and index is read only by the 512 case.
    ''' rawData must hold at least BytesSingolaVar bytes for the array copies, and at least as many
    ''' bytes as BitConverter reads in the numeric paths; otherwise an exception is thrown.
    ''' </summary>
    Public Function FormatRawValue(ByVal index As Integer, ByVal descriptor As GallaNor.OggettoDescrittoreClassFromDatabase, ByVal rawData As Byte()) As String
        '----------------------------
        '----------------------------
        '----------------------------
        Dim item As GallaNor.OggettoDescrittoreClassFromDatabase = descriptor
        Select Case item.Representation_for_256_type

            Case &H300S ' 768 - "Character Array":
                Dim charBuffer As Byte() = {}
                ' The buffer is one byte longer than the value and the data is copied from
                ' position 1, because the hex helper takes a one-based array; slot 0 stays 0. For
                ' a 2-byte value the buffer is {0, b0, b1}.
                Array.Resize(charBuffer, item.BytesSingolaVar + 1)

                Array.Copy(rawData, 0, charBuffer, 1, item.BytesSingolaVar)

                Dim charSwap As Boolean = True ' comunque la funzione si inverte da sola in base allo strumento
                Dim charHex As String = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(item.BytesSingolaVar, charSwap, charBuffer)

                Return LandaVik.StringModule.BIN_FROM_HEX(charHex)
                '----------------------------
            Case &H500S ' 1280 - "Uint Hex XXXXArray":
                Dim hexBuffer As Byte() = {}
                Array.Resize(hexBuffer, item.BytesSingolaVar + 1)

                Array.Copy(rawData, 0, hexBuffer, 1, item.BytesSingolaVar)

                Dim hexSwap As Boolean = True ' comunque la funzione si inverte da sola in base allo strumento
                Dim hexText As String = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(item.BytesSingolaVar, hexSwap, hexBuffer)

                ' Builds the same one-based hex text as the character case, but returns it with a
                ' 0x prefix instead of passing it through BIN_FROM_HEX.
                Return "0x" & hexText
                '----------------------------
            Case &H200S ' 512 - "Uint Hex XXXX0xArray":
                Dim deviceBuffer As Byte() = {}
                Array.Resize(deviceBuffer, item.BytesSingolaVar + 1)

                Array.Copy(rawData, 0, deviceBuffer, 1, item.BytesSingolaVar)

                ' in questo caso occorre sapere se lo strumento gestisce i dati in lsbmsb o msblsb
                Dim deviceSwap As Boolean = False
                ' The swap flag is the opposite of the device's LSBMSB entry, found through the
                ' calibration at index and its Devicename, so a device with LSBMSB False gets
                ' swapped hex.
                If Not App.State.ApplicationState.Calibrations(index).ECTCommObj.DevIDVAR(App.State.ApplicationState.Calibrations(index).BasicCalibrationInfo.Devicename).LSBMSB Then
                    deviceSwap = True
                End If

                Dim deviceHex As String = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(item.BytesSingolaVar, deviceSwap, deviceBuffer)

                Return "0x" & deviceHex
                '----------------------------
            Case Else
                ' A 4-byte float is read as a Single and scaled as a Single. An 8-byte float takes
                ' the Double branch below, and a float flag with width 1 or 2 is handled as an
                ' integer.
                If item.FloatValue And item.BytesSingolaVar = 4 Then
                    Dim rawSingle = BitConverter.ToSingle(rawData, 0)
                    Dim scaledSingle = item.riga(2).Scaling.IngOrigToScaledIng_X_Single(rawSingle)

                    Return LandaVik.StringModule.FORMATTA_VALORE(scaledSingle, item.riga(2).Format)
                Else

                    Dim scaledValue As Double
                    ' Integer widths are read as unsigned values in the machine's byte order, and
                    ' signedness is left to the scaler through item.Signed. Every numeric result
                    ' is scaled and formatted through riga(2).
                    Select Case item.BytesSingolaVar
                        Case 1
                            scaledValue = item.riga(2).Scaling.BintoingDouble_X(rawData(0), item.BytesSingolaVar, item.Signed)
                        Case 2
                            Dim rawWord As UInt16 = BitConverter.ToUInt16(rawData, 0)
                            scaledValue = item.riga(2).Scaling.BintoingDouble_X(rawWord, item.BytesSingolaVar, item.Signed)
                        Case 4
                            Dim rawDWord As UInt32 = BitConverter.ToUInt32(rawData, 0)
                            scaledValue = item.riga(2).Scaling.BintoingDouble_X(rawDWord, item.BytesSingolaVar, item.Signed)
                        Case 8
                            If item.FloatValue Then
                                scaledValue = item.riga(2).Scaling.IngOrigToScaledIng_X_Double(BitConverter.ToDouble(rawData, 0))
                            Else
                                Dim rawQWord As UInt64 = BitConverter.ToUInt64(rawData, 0)
                                ' An 8-byte integer goes through BintoingDecimal_X instead of
                                ' BintoingDouble_X.
                                scaledValue = item.riga(2).Scaling.BintoingDecimal_X(rawQWord, item.BytesSingolaVar, item.Signed)
                            End If
                        ' Any width other than 1, 2, 4 or 8 is shown as a scaled value of 0.
                        Case Else
                            scaledValue = 0
                    End Select

                    Return LandaVik.StringModule.FORMATTA_VALORE(scaledValue, item.riga(2).Format)

                End If
        End Select

    End Function

    ''' <summary>
    ''' Integers up to width 4 are clamped and wrapped first. Floats and 8-byte values are not, so
    ''' out-of-range input makes the conversion throw; the error is swallowed and the result stays
    ''' width zero bytes. For example, isFloat with width 1 and value -1 gives {0}.
    ''' </summary>
    Private Function ToBytesByWidth(ByVal value As Double, ByVal isFloat As Boolean, ByVal width As Byte) As Byte()
        '----------------------------
        '----------------------------
        '----------------------------
        Dim result As Byte() = {}
        ' The array starts as width zero bytes, which is what width 3 and any unlisted width
        ' return; width 0 gives an empty array.
        Array.Resize(result, width)
        ' An integer value is first held to what the width can hold, from the signed minimum to
        ' the unsigned maximum, and a negative one is taken as its two's complement. For one byte,
        ' 300 gives {255}, -1 gives {255} and -200 gives {128}.
        If Not isFloat AndAlso width <= 4 Then value = Math.Max(-(256.0 ^ width) / 2, Math.Min(256.0 ^ width - 1, Math.Round(value)))
        If Not isFloat AndAlso width <= 4 AndAlso value < 0 Then value += 256.0 ^ width

        Select Case width
            Case 1
                Try
                    ' Values round half to even, so 2.5 gives 2.
                    result(0) = CByte(value)
                Catch
                End Try
            Case 2
                Try
                    ' GetBytes replaces the array with one in the machine's byte order.
                    result = BitConverter.GetBytes(CUShort(value))
                Catch
                End Try

            Case 4
                Try
                    If isFloat Then
                        result = BitConverter.GetBytes(CSng(value))
                    Else
                        ' The clamp above keeps value between 0 and 4294967295 here, so CUInt does
                        ' not overflow. For example, 70000 gives {112, 17, 1, 0} on a
                        ' little-endian machine.
                        result = BitConverter.GetBytes(CUInt(value))
                    End If

                Catch
                End Try
            Case 8
                Try
                    If isFloat Then
                        result = BitConverter.GetBytes(CDbl(value))
                    Else
                        ' 8-byte integers are not clamped. A negative value becomes its two's
                        ' complement through CLng, so -1 gives eight 255 bytes, while a value
                        ' above the ULong range throws and leaves eight zero bytes.
                        result = If(value < 0, BitConverter.GetBytes(CLng(value)), BitConverter.GetBytes(CULng(value)))
                    End If

                Catch
                End Try
            Case 3
        End Select


        Return result
    End Function

    ''' <summary>
    ''' The outputs are written only when the device read returns True; otherwise notes and
    ''' defaultExtension keep what the caller passed in.
    ''' </summary>
    Public Sub LoadDescriptorNotesAndDefaultExtension(ByVal calibrationIndex As Integer, ByVal category As LandaVik.LorneNex.SoftwareCategory, ByVal descriptorName As String, ByRef notes As String, ByRef defaultExtension As String)
        ' These flags and readText are handed to the read call and not examined afterwards.
        Dim readFlagA As Boolean = False
        Dim readFlagB As Boolean = False
        Dim readText As String = ""
        Dim readFlagC As Boolean = False
        Dim readFlagD As Boolean = False
        Dim readFlagE As Boolean = False
        '----------------------
        Dim deviceData As New DataSet()
        '----------------------

        If App.State.ApplicationState.Calibrations(calibrationIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO _
               (App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.Remotable32Agent, App.Data.StartupModule.AlterDeviceMode, deviceData, App.State.ApplicationState.Calibrations(calibrationIndex).Device_selezionato_fullPathDeviceName, readFlagE, readFlagA, readFlagB, readText, Not App.Data.StartupModule.DeviceAlterFlag, readFlagC, readFlagD, False) Then
            '---------------------
            Dim foundNotes As String = ""
            Dim foundExtension As String = ""
            ' The lookup runs against the DataSet that was passed to the read, using the category
            ' and descriptor name.
            GallaNor.ECTCalibrationMethods.GetDescriptorNotesAndDefaultExtensionWithoutDotByCategoryDescriptorNameAndOpenDb(category, descriptorName _
                                                                                                                     , deviceData, foundNotes, foundExtension)

            ' The condition is constant, so after a successful read both outputs take whatever the
            ' lookup left in the locals, which are empty strings if it set nothing.
            If True Then
                notes = foundNotes
                defaultExtension = foundExtension
            End If
        End If


    End Sub

    ''' <summary>
    ''' Orders tree nodes whose Tag converts to True before the others, then by the text of the
    ''' "cname" cell. For example, Tag True "Beta" gives "AAA_Beta" and Tag False "Alpha" gives
    ''' "ZZZ_Alpha", so Beta sorts first.
    ''' </summary>
    Public Class ComparisonSorter
        Implements IComparer
        Public Sub New() : End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim Node1 As DevComponents.AdvTree.Node = CType(x, DevComponents.AdvTree.Node)
            Dim Node2 As DevComponents.AdvTree.Node = CType(y, DevComponents.AdvTree.Node)
            Dim Name1 As String, Name2 As String

            ' CBool of a Nothing Tag is False, which places that node in the ZZZ_ group. A Tag
            ' that cannot convert to Boolean, or an item that is not a Node, throws.
            If CBool(Node1.Tag) Then Name1 = "AAA_" Else Name1 = "ZZZ_"
            If CBool(Node2.Tag) Then Name2 = "AAA_" Else Name2 = "ZZZ_"

            Name1 = Name1 & Node1.Cells("cname").Text
            Name2 = Name2 & Node2.Cells("cname").Text

            ' The < and > operators compare strings under the project's Option Compare setting, so
            ' case sensitivity follows that setting.
            If Name1 < Name2 Then : Return -1
            ElseIf Name1 > Name2 Then : Return 1
            Else : Return 0
            End If
        End Function


    End Class


    Public Class ComparisonReverseSorter
        Implements IComparer
        Public Sub New() : End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim Node1 As DevComponents.AdvTree.Node = CType(x, DevComponents.AdvTree.Node)
            Dim Node2 As DevComponents.AdvTree.Node = CType(y, DevComponents.AdvTree.Node)
            Dim Name1 As String, Name2 As String

            ' Reverse of the ComparisonSorter ordering, which puts nodes whose Tag is True first,
            ' then sorts by "cname" text.
            If CBool(Node1.Tag) Then Name1 = "AAA_" Else Name1 = "ZZZ_"
            If CBool(Node2.Tag) Then Name2 = "AAA_" Else Name2 = "ZZZ_"

            Name1 = Name1 & Node1.Cells("cname").Text
            Name2 = Name2 & Node2.Cells("cname").Text

            ' The signs are swapped, so the whole order reverses: untagged nodes come first and
            ' names run from Z to A. The Beta and Alpha example above now returns 1.
            If Name1 < Name2 Then : Return 1
            ElseIf Name1 > Name2 Then : Return -1
            Else : Return 0
            End If
        End Function


    End Class

End Module
End Namespace
