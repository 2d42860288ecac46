''' <summary>
''' Gathers stateless numeric helpers: dot-separated number text, tolerant comparisons, range
''' wrapping, bit reading and setting, two's-complement conversions, byte packing and null-tolerant
''' DataRow reads. No member keeps state. Byte-order flags choose between BitConverter's native
''' order and its reverse, and several helpers pair up, such as MAXINTERO feeding
''' CONV_COMP2_Limite_con_segno.
''' </summary>
Public Module MathModule

    ''' <summary>
    ''' Uses round-trip "R" text with any comma turned into a dot, e.g. "0,1" becomes "0.1". When
    ''' that text is longer than 21 characters, plain ToString is used instead.
    ''' </summary>
    Public Function PreciseRepresentation(numero As Double) As String
        Dim numero1 = numero.ToString("R").Replace(",", ".")
        numero1 = If(numero1.Length > 21, numero.ToString.Replace(",", "."), numero1)
        Return numero1
    End Function

    Public Function PreciseRepresentation(numero As Decimal) As String
        ' Decimal text keeps its scale's trailing zeros, so 1.50D gives "1.50".
        Dim numero1 = numero.ToString.Replace(",", ".")
        numero1 = If(numero1.Length > 21, numero.ToString.Replace(",", "."), numero1)
        Return numero1
    End Function

    Public Function HasValue(value As Double) As Boolean
        ' False for NaN and for either infinity, e.g. 1/0.0.
        Return Not Double.IsNaN(value) And Not Double.IsInfinity(value)
    End Function

    Public Function UguaglianzaTollerante(primoTermine As Double,
                                         secondoTermine As Double,
                                         Optional tolleranza As Double = 0.00000001) As Boolean

        ' Strictly less than the tolerance: a difference exactly equal to it counts as unequal,
        ' and NaN gives False. 0.1+0.2 against 0.3 differs by about 5.5e-17, so it is True.
        If Math.Abs(primoTermine - secondoTermine) < tolleranza Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Enum DirezioniCOnfronto
        DIREZIONE_MAGGIORE = 1
        DIREZIONE_MINORE = 2
        ' The names TalvaLor's interpolation dialog uses, which say how the second term stands to the
        ' first: maggiore, the limit is above the value (value below the minimum); minore, below it.
        maggiore = DIREZIONE_MINORE
        minore = DIREZIONE_MAGGIORE
        ' The calibration editor's spelling, which says how the first term (the value) stands to the second (the
        ' limit): maggiore_, above it (past the maximum); minore_, below it (under the minimum).
        maggiore_ = DIREZIONE_MAGGIORE
        minore_ = DIREZIONE_MINORE
    End Enum
    Public Function ConfrontoTollerante(primoTermine As Double,
                                        DIREZIONE As DirezioniCOnfronto,
                                        secondoTermine As Double,
                                        Optional tolleranza As Double = 0.00000001) As Boolean

        ' Values within tolerance never compare as greater or smaller, e.g. 5.0 against
        ' 5.000000001.
        If Math.Abs(primoTermine - secondoTermine) < tolleranza Then
            Return False
        End If

        ' DIREZIONE_MAGGIORE, minore and maggiore_ test first > second; DIREZIONE_MINORE, maggiore
        ' and minore_ test first < second. For 6 against 5, maggiore_ gives True and maggiore
        ' gives False. Any other value returns False.
        Select Case DIREZIONE
            Case DirezioniCOnfronto.DIREZIONE_MAGGIORE
                Return primoTermine > secondoTermine
            Case DirezioniCOnfronto.DIREZIONE_MINORE
                Return primoTermine < secondoTermine
        End Select
        Return False
    End Function

    Public Sub Swap(ByRef i1 As Integer, ByRef i2 As Integer)
        Dim swap_ As Integer
        swap_ = i1
        i1 = i2
        i2 = swap_
    End Sub
    Public Sub Swap(ByRef i1 As Long, ByRef i2 As Long)
        Dim swap_ As Long
        swap_ = i1
        i1 = i2
        i2 = swap_
    End Sub
    Public Sub Swap(ByRef i1 As Double, ByRef i2 As Double)
        Dim swap_ As Double
        swap_ = i1
        i1 = i2
        i2 = swap_
    End Sub
    Public Function MinOfInt(a As Integer, b As Integer) As Integer
        If a < b Then
            Return a
        Else
            Return b
        End If
    End Function
    Public Function MaxOfInt(a As Integer, b As Integer) As Integer
        If a > b Then
            Return a
        Else
            Return b
        End If
    End Function
    ''' <summary>
    ''' With NaN, the comparison fails and b is returned, so MinOfDouble(NaN, 1) is 1 but
    ''' MinOfDouble(1, NaN) is NaN.
    ''' </summary>
    Public Function MinOfDouble(a As Double, b As Double) As Double
        If a < b Then
            Return a
        Else
            Return b
        End If
    End Function

    Public Function MaxOfDouble(a As Double, b As Double) As Double
        If a > b Then
            Return a
        Else
            Return b
        End If
    End Function
    Public Function MinOfSingle(a As Single, b As Single) As Single
        If a < b Then
            Return a
        Else
            Return b
        End If
    End Function

    Public Function MaxOfSingle(a As Single, b As Single) As Single
        If a > b Then
            Return a
        Else
            Return b
        End If
    End Function
    ''' <summary>
    ''' datainv False reads Offset as the high byte: bytes &amp;H12,&amp;H34 give &amp;H1234 (4660);
    ''' True gives &amp;H3412 (13330). Offset+1 must lie inside the array.
    ''' </summary>
    Public Function ValoreIndianoWord(vettore As Byte(), Offset As Integer, datainv As Boolean) As UInt16
        If Not datainv Then
            Return 256 * vettore(Offset) + vettore(Offset + 1)
        Else
            Return 256 * vettore(Offset + 1) + vettore(Offset)
        End If
    End Function
    Public Function MAXINTERO(Nbytes As Integer) As Double
        ' Largest unsigned value in N bytes: 2 gives 65535, 4 gives 4294967295. The Double holds
        ' it exactly up to N = 6.
        Return 256 ^ Nbytes - 1
    End Function
    ''' <summary>
    ''' Wraps myNumber into a..b with period b-a+1, which needs a &lt;= b. For a=1, b=12: 14 Mod 12
    ''' gives 2; 0 becomes 12; and -13 Mod 12 gives -1 (VB Mod keeps the dividend's sign), which
    ''' becomes 11.
    ''' </summary>
    Public Function NumeroDaAaB(a As Integer, b As Integer, myNumber As Integer) As Integer
        If (myNumber >= a And myNumber <= b) Then
            Return myNumber
        End If
        myNumber = myNumber Mod ((b - a) + 1)
        While (myNumber < a)
            myNumber += (b - a) + 1
        End While
        While (myNumber > b)
            myNumber -= (b - a) + 1
        End While

        Return myNumber
    End Function

    Public Function BoolToInt01(b As Boolean) As Int16
        If b = True Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Function Int01ToBool(i As Integer) As Boolean
        ' Any non-zero value, negative included, is True.
        If i = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns bits primo..Ultimo shifted so primo lands at bit 0. A bit is set when OR-ing its
    ''' mask leaves the byte unchanged. For 180 (bits 7,5,4,2) with range 2..5, bits 2,4,5 give
    ''' 1+4+8 = 13. Reversed only runs the loop from Ultimo down; each weight is still
    ''' 2^(position-primo).
    ''' </summary>
    Public Function Valore_dei_bit(pippo1 As Byte, primo As Byte, Ultimo As Byte, Optional Reversed As Boolean = False) As Byte
        Dim valore1 As Int32
        Dim possibitbyte As Int16
        Dim valore As Byte = 0

        Dim start As Int16, stp As Int16, inc As Int16

        If Reversed Then
            inc = -1
            start = Ultimo
            stp = primo
        Else
            inc = 1
            start = primo
            stp = Ultimo
        End If

        For possibitbyte = start To stp Step inc
            valore1 = 2 ^ possibitbyte
            If (pippo1 Or valore1) = pippo1 Then
                valore = valore + 2 ^ (possibitbyte - primo)
            End If
        Next
        Return valore
    End Function

    ''' <summary>
    ''' Reads a field that may run past bit 7 into pippo2, placing visited bits at result bits 0
    ''' upward. Forward, primo=4 and Ultimo=11 take pippo1 bits 4..7, then pippo2 bits 0..3:
    ''' &amp;HA0 and &amp;H03 give 10+48 = 58.
    ''' </summary>
    Public Function Valore_dei_bit_integer(pippo1 As Byte, pippo2 As Byte, primo As Byte, Ultimo As Byte, Optional Reversed As Boolean = False) As Int32
        Dim valore1 As Int32
        Dim possibitbyte As Integer
        Dim valore As Int32 = 0
        Dim indice As Integer

        Dim start As Integer, stp As Integer, inc As Integer, size1 As Integer, size2 As Integer

        ' Reversed numbers positions from pippo1's top bit (0 means bit 7) and goes downward, so
        ' the field comes out mirrored. Past position 7, it continues from pippo2's bit 7 down to
        ' 15-Ultimo.
        If Reversed Then
            inc = -1
            start = 7 - primo
            stp = 7 - Ultimo
            If stp < 0 Then
                size1 = 7
                size2 = size1 + stp + 1
                stp = 0
            End If
        Else
            inc = 1
            start = primo
            stp = Ultimo
            If stp > 7 Then
                size1 = 0
                size2 = stp - 7 - 1
                stp = 7
            End If
        End If

        indice = -1
        For possibitbyte = start To stp Step inc
            indice = indice + 1
            valore1 = 2 ^ possibitbyte
            If (pippo1 Or valore1) = pippo1 Then
                valore = valore + 2 ^ indice
            End If
        Next

        If pippo2 > 0 AndAlso Ultimo > 7 Then
            For possibitbyte = size1 To size2 Step inc
                indice = indice + 1
                valore1 = 2 ^ possibitbyte
                If (pippo2 Or valore1) = pippo2 Then
                    valore = valore + 2 ^ indice
                End If
            Next
        End If
        Return valore
    End Function

    Function TrueToOne(valorebool As Boolean) As Int16
        If valorebool = True Then
            Return 1
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' BitArray index 0 is the least significant bit, so setting position 3 on 0 gives 8. Positions
    ''' from 8 leave DATO unchanged.
    ''' </summary>
    Public Sub Setta_Bit_on(ByRef DATO As Byte, POSIZIONE As Byte)
        Dim bits As New System.Collections.BitArray(New Byte() {DATO})
        If POSIZIONE < bits.Count Then bits.Set(POSIZIONE, True)
        DATO = ConvertToByte(bits)
    End Sub

    Public Sub Setta_Bit_off(ByRef DATO As Byte, POSIZIONE As Byte)
        Dim bits As New System.Collections.BitArray(New Byte() {DATO})
        If POSIZIONE < bits.Count Then bits.Set(POSIZIONE, False)
        DATO = ConvertToByte(bits)
    End Sub

    ''' <summary>
    ''' BitConverter's native byte order makes index 0 the number's lowest bit on little-endian
    ''' machines. Positions from 64 throw from BitArray.Set.
    ''' </summary>
    Public Sub Setta_Bit_on(ByRef DATO As ULong, POSIZIONE As Byte)
        Dim bits As New System.Collections.BitArray(System.BitConverter.GetBytes(DATO))
        bits.Set(POSIZIONE, True)
        DATO = ConvertToUlong(bits)
    End Sub

    Public Sub Setta_Bit_off(ByRef DATO As ULong, POSIZIONE As Byte)
        Dim bits As New System.Collections.BitArray(System.BitConverter.GetBytes(DATO))
        bits.Set(POSIZIONE, False)
        DATO = ConvertToUlong(bits)
    End Sub

    ''' <summary>
    ''' More than 8 bits yields 0 instead of throwing; fewer bits fill the low positions.
    ''' </summary>
    Public Function ConvertToByte(bits As System.Collections.BitArray) As Byte
        If bits.Count > 8 Then
            Return 0
        End If
        Dim myByte(0) As Byte
        bits.CopyTo(myByte, 0)
        Return myByte(0)
    End Function

    Public Function ConvertToUlong(bits As System.Collections.BitArray) As ULong
        If bits.Count > 64 Then
            Return 0
        End If
        Dim myByte(7) As Byte
        bits.CopyTo(myByte, 0)
        Return BitConverter.ToUInt64(myByte, 0)
    End Function

    Public Function Bit_on(DATO As Byte, POSIZIONE As Byte) As Boolean
        If POSIZIONE > 7 Then Return False
        ' Widened to Short so GetBytes can be used; only the first byte's bits 0..7 are read, e.g.
        ' 5 at position 2 is True.
        Dim bits As New System.Collections.BitArray(System.BitConverter.GetBytes(CShort(DATO)))
        Return bits.Get(POSIZIONE)
    End Function

    Public Function Bit_on(DATO As UInt32, POSIZIONE As Integer) As Boolean
        ' Positions past the width return False, while a negative position throws from
        ' BitArray.Get.
        If POSIZIONE > 31 Then Return False
        Dim bits As New System.Collections.BitArray(System.BitConverter.GetBytes(DATO))
        Return bits.Get(POSIZIONE)
    End Function

    Public Function Bit_on(DATO As ULong, POSIZIONE As Integer) As Boolean
        If POSIZIONE > 63 Then Return False
        Dim bits As New System.Collections.BitArray(BitConverter.GetBytes(DATO))
        Return bits.Get(POSIZIONE)
    End Function

    Public Function LimitaIntegerA(limite As Integer, DaLimitare As Integer) As Integer
        ' Clamps only from above: with limite 10, 15 gives 10 and -3 stays -3.
        If DaLimitare > limite Then
            Return limite
        Else
            Return DaLimitare
        End If
    End Function


    Public Sub CONV_COMP2_Limite_con_segno(ByRef DATO As Double, limitelongDispari As ULong)
        ' Reads an unsigned raw value as signed given the odd maximum, e.g. MAXINTERO(2) = 65535.
        ' Then 65535 becomes -1, 32768 becomes -32768, and 32767 stays.
        If (DATO >= (limitelongDispari + 1) / 2) Then DATO = DATO - (limitelongDispari + 1)
    End Sub

    ''' <summary>
    ''' Inverse of the above: adds 256^N to negatives, so for N=2, -1 becomes 65535; non-negative
    ''' values stay.
    ''' </summary>
    Public Sub CONV_COMP2_INVERSA_seCCA(ByRef DATO As Int64, Nbytes As Integer)
        Dim j As Int64
        Dim moltiplic As Int64 = 1
        For j = 1 To Nbytes
            moltiplic = moltiplic * 256
        Next

        If DATO < 0 Then
            DATO = moltiplic + DATO
        End If

    End Sub

    ''' <summary>
    ''' Writes NumeroBytes bytes of Numero into Buff at StartIndex. lsbmsb True keeps BitConverter
    ''' order, and False puts the most significant byte first: &amp;H1234 with 2 bytes gives
    ''' &amp;H12, &amp;H34. The result is True whenever no exception occurs.
    ''' </summary>
    Public Function NETsplitNumberToArrayOfBytes(Numero As ULong, NumeroBytes As Byte, StartIndex As Integer, ByRef Buff() As Byte, lsbmsb As Boolean) As Boolean
        Dim bt1() As Byte = {}

        Select Case NumeroBytes
            Case 1
                ReDim bt1(0)
                bt1(0) = CByte(Numero)
            Case 2
                bt1 = BitConverter.GetBytes(CUShort(Numero))
            Case 4
                bt1 = BitConverter.GetBytes(CUInt(Numero))
            Case 8
                bt1 = BitConverter.GetBytes(CULng(Numero))
            Case 3

        End Select

        If Not lsbmsb Then Array.Reverse(bt1)
        Array.ConstrainedCopy(bt1, 0, Buff, StartIndex, NumeroBytes)
        Return True

    End Function

    Public Function CalcolavaloreDaArray(valore1() As Byte) As UInt32
        ' Reads the first four bytes in native order; a shorter array throws.
        Return BitConverter.ToUInt32(valore1, 0)
    End Function


    Public Function DoubleNonNull(ricordo As System.Data.DataRow, nomeCampo As String) As Double
        ' A DBNull field gives 0, while a non-numeric value makes CDbl throw. A column name the
        ' row lacks throws in the lookup.
        If IsDBNull(ricordo(nomeCampo)) Then
            Return 0
        End If

        Return CDbl(ricordo(nomeCampo))
    End Function

    Public Function Int32NonNull(ricordo As System.Data.DataRow, nomeCampo As String) As Int32
        If IsDBNull(ricordo(nomeCampo)) Then
            Return 0
        End If

        ' Convert.ToInt32 rounds halves to even (2.5 to 2, 3.5 to 4), and any conversion error
        ' gives 0. The column lookup above sits outside the Try.
        Try
            Return Convert.ToInt32(ricordo(nomeCampo))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function DoubleToInt32(oo As Double) As Int32
        Dim i As Int32 = 0
        Try
            ' Half-even rounding as above; NaN or values beyond Int32, e.g. 1e10, fall to 0.
            i = Convert.ToInt32(oo)
        Catch ex As Exception
            i = 0
        End Try

        Return i
    End Function

    Public Function GeneralReadFloatDataFromBuffer(ByVal Buffer() As Byte, NByte As Integer, LSBMSB As Boolean, ByRef OkValue As Boolean) As Double
        OkValue = True
        ' The first byte is skipped, so Buffer needs NByte+1 bytes. For 4 bytes &H3F,&H80,0,0
        ' after it, LSBMSB False reverses them to read 1.0. Other sizes set OkValue False and
        ' return 0.
        Dim DiscardBytes As Integer = 1
        Dim ValoreDato As Double = 0
        Select Case NByte
            Case 4, 8
                Dim myFormatBytes(NByte - 1) As Byte
                Array.Copy(Buffer, DiscardBytes, myFormatBytes, 0, NByte)
                If Not LSBMSB Then
                    Array.Reverse(myFormatBytes)
                End If
                Select Case NByte
                    Case 4
                        ValoreDato = BitConverter.ToSingle(myFormatBytes, 0)
                    Case 8
                        ValoreDato = BitConverter.ToDouble(myFormatBytes, 0)
                End Select
            Case Else
                OkValue = False
        End Select

        Return ValoreDato
    End Function

End Module
