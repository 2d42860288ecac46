' Parses numeric text, formats numbers back into text, and cleans or reshapes strings for the rest
' of the program. Its only module state is compiled regular expressions, which are only read.
' Numeric input goes through ValTollerante_BinEsaDecSeparatori, which tries three forms in turn:
' binary text in dotted nibble form ending in "b" (via BIN_TO_ESA), then hex with a "0x" prefix or
' "h" suffix (via ValEsa), then decimal text read with either comma or point after any
' parenthesized notes are dropped. Several formatting helpers turn every comma of their output
' into a point, so the result does not depend on the culture's separator. BIN_FROM_HEX writes
' exactly the dotted form BIN_TO_ESA reads, and NomeErrato checks dotted names by passing each
' segment through NormalizzaNome and then an identifier pattern.
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices
Imports System.Numerics

Public Module StringModule

    ''' <summary>
    ''' Linear scan using the VB "=" string comparison; it returns the first matching index, so with
    ''' duplicate entries the lowest index wins, and it returns -1 for an empty list or when nothing
    ''' matches.
    ''' </summary>
    Public Function GetIndexOfItemInList(itemstring As String, stringlist As List(Of String)) As Integer

        GetIndexOfItemInList = -1

        For i As Integer = 0 To stringlist.Count - 1
            If stringlist(i) = itemstring Then
                GetIndexOfItemInList = i
                Exit For
            End If
        Next

    End Function


    ''' <summary>
    ''' The pattern is not anchored, so IsMatch succeeds when any word in the text is hex digits
    ''' followed by "h": "x 1Fh y" matches as well as "1Fh". Callers that need the whole text to be
    ''' hex also check the suffix.
    ''' </summary>
    Private Const re_esa_finaleh As String = "\b[0-9a-fA-F]+h\b"
    Private Const ro_esa_finaleh As RegexOptions = RegexOptions.Compiled
    Private esa_finaleh As New Regex(re_esa_finaleh, ro_esa_finaleh)

    ''' <summary>
    ''' Returns False for Nothing instead of letting the regex throw; otherwise it returns true if
    ''' the text contains a hex word with an h suffix somewhere in it.
    ''' </summary>
    Public Function ValidEsaFinalh(ByVal stringa As String) As Boolean
        If stringa Is Nothing Then Return False
        Return esa_finaleh.IsMatch(stringa)
    End Function

    ''' <summary>
    ''' Also unanchored: "size 0x1F" matches because the hex word only needs word boundaries around
    ''' it.
    ''' </summary>
    Private Const re_esa_0x As String = "\b0[xX][0-9a-fA-F]+\b"
    Private Const ro_esa_0x As RegexOptions = RegexOptions.Compiled
    Private esa_0x As New Regex(re_esa_0x, ro_esa_0x)

    Public Function ValidEsa0x(ByVal stringa As String) As Boolean
        If stringa Is Nothing Then Return False
        Return esa_0x.IsMatch(stringa)
    End Function

    ''' <summary>
    ''' Upper-cases and trims, then reads the digits after "0X" or before a final "H" as an unsigned
    ''' 64-bit hex number. Text in neither form, text that fails to parse, and values over 16 hex
    ''' digits (overflow) all give 0. Examples: "ffh" becomes "FFH", then "FF", which gives 255;
    ''' "0x1F(note)" gives 31.
    ''' </summary>
    Public Function ValEsa(ByVal stringa As String) As ULong
        ValEsa = 0

        Dim esa As String
        esa = stringa.ToUpper.Trim
        If esa.StartsWith("0X") Then
            If esa.Length > 2 Then
                Try
                    Dim s As String = esa
                    ' Only in the 0x form, everything from the first "(" on is ignored, so
                    ' "0X1F(ABC)" is read as "0X1F". The h form has no such cut.
                    Dim indicepar As Integer = esa.IndexOf("(")
                    If indicepar >= 0 Then s = esa.Substring(0, indicepar)

                    ' Mid is 1-based, so Mid(s, 3) skips the "0X". If nothing is left, as with
                    ' "0X(", parsing throws and the catch returns 0.
                    ValEsa = ULong.Parse(Mid(s, 3), System.Globalization.NumberStyles.HexNumber)
                Catch ex As Exception
                    ValEsa = 0
                End Try
            End If
        ElseIf esa.EndsWith("H") Then
            ' A lone "H" is excluded; "12H" gives 18.
            If esa.Length > 1 Then
                Try
                    ValEsa = ULong.Parse(esa.Substring(0, esa.Length - 1), System.Globalization.NumberStyles.HexNumber)

                Catch ex As Exception
                    ValEsa = 0
                End Try
            End If
        End If

    End Function

    ''' <summary>
    ''' The order of tests matters: binary is tried first, then hex, then decimal, because
    ''' ValVirgoleDouble would read "1010b" or "0x1F" as 0. Errore can only become True on the
    ''' decimal path; a hex or binary text that fails to parse returns 0 with Errore still False.
    ''' Example: "1010b" gives BIN_TO_ESA "A", then ValEsa("0xA") = 10. ULong results above 2^53
    ''' lose precision in the Double.
    ''' </summary>
    Public Function ValTollerante_BinEsaDecSeparatori(ByVal Stringa As String, Optional ByRef Errore As Boolean = False) As Double
        Errore = False
        Stringa = Trim(Stringa)
        If ValidBinary(Stringa) Then
            ValTollerante_BinEsaDecSeparatori = ValEsa("0x" + BIN_TO_ESA(Stringa))
        ElseIf (ValidEsa0x(Stringa) AndAlso Stringa.StartsWith("0x", StringComparison.OrdinalIgnoreCase)) Or (ValidEsaFinalh(Stringa) AndAlso Stringa.EndsWith("h", StringComparison.OrdinalIgnoreCase)) Then
            ValTollerante_BinEsaDecSeparatori = ValEsa(Stringa)
        Else
            ValTollerante_BinEsaDecSeparatori = ValVirgoleDouble(Stringa, Errore)
        End If


    End Function

    ''' <summary>
    ''' Replaces commas one at a time with the Mid statement until InStr finds none: "1,234,5"
    ''' becomes "1.234.5". For Nothing, InStr returns 0, so Nothing comes back unchanged.
    ''' </summary>
    Public Function NormalizzaVirgola(ByVal stringa As String) As String
        While InStr(stringa, ",") > 0
            Dim pos As Integer = InStr(stringa, ",")
            Mid(stringa, pos, 1) = "."
        End While
        NormalizzaVirgola = stringa
    End Function

    ''' <summary>
    ''' Accepts comma or point as the decimal mark and always parses with the invariant culture, so
    ''' "3,5 (mm)" becomes "3.5 " and then 3.5. Errore is set only for Nothing; text that cannot be
    ''' parsed returns 0 with Errore False. A comma used as a thousands separator turns into a
    ''' second point: "1,234.5" becomes "1.234.5", which fails and gives 0.
    ''' </summary>
    Public Function ValVirgoleDouble(ByVal stringa As String, Optional ByRef Errore As Boolean = False) As Double
        Errore = False
        If stringa Is Nothing Then
            Errore = True
            ValVirgoleDouble = 0
        Else
            stringa = stringa.Replace(",", ".")
            ' Parenthesized notes are removed after the comma replacement, so a comma inside the
            ' parentheses makes no difference.
            If stringa.Contains("(") Then
                stringa = RimuoviContenutoParentesi(stringa)
            End If

            ' An empty string gives 0 without a parse attempt. Text that is only blanks after the
            ' parentheses are removed, such as "(x) ", reaches Double.Parse and also ends as 0
            ' through the catch.
            Select Case stringa
                Case ""
                    ValVirgoleDouble = 0
                Case Else
                    Try
                        ' NumberStyles.Float allows surrounding white space, a leading sign, one
                        ' decimal point and an exponent such as "1.5E3", but no group separators.
                        ValVirgoleDouble = Double.Parse(stringa, NumberStyles.Float, CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        ValVirgoleDouble = 0
                    End Try
            End Select
        End If


    End Function

    ''' <summary>
    ''' Same steps as ValVirgoleDouble but parses to Decimal: about 28 significant digits and no
    ''' binary rounding. Errore again marks only Nothing; parse failures and values outside the
    ''' Decimal range return 0.
    ''' </summary>
    Public Function ValVirgoleDecimal(ByVal stringa As String, Optional ByRef Errore As Boolean = False) As Decimal
        Errore = False
        If stringa Is Nothing Then
            Errore = True
            ValVirgoleDecimal = 0
        Else
            stringa = stringa.Replace(",", ".")

            If stringa.Contains("(") Then
                stringa = RimuoviContenutoParentesi(stringa)
            End If
            Select Case stringa
                Case ""
                    ValVirgoleDecimal = 0
                Case Else
                    Try
                        ValVirgoleDecimal = Decimal.Parse(stringa, NumberStyles.Float, CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        ValVirgoleDecimal = 0
                    End Try
            End Select
        End If


    End Function

    ''' <summary>
    ''' Keeps only the characters at nesting depth zero, dropping the parentheses and everything
    ''' inside them, nested levels included. A ")" with no open "(" is dropped and leaves the depth
    ''' at 0; an unclosed "(" drops the rest of the text. Trace: "a(b(c)d)e)f(g" gives "aef".
    ''' </summary>
    Public Function RimuoviContenutoParentesi(ByVal input As String) As String
        If String.IsNullOrEmpty(input) Then Return input

        ' Preallocate output array with max possible length
        Dim result(input.Length - 1) As Char
        ' length counts the characters written so far. result is as long as the input, and output
        ' never exceeds input, so the index cannot overflow.
        Dim length As Integer = 0
        Dim level As Integer = 0

        For Each c As Char In input
            If c = "("c Then
                level += 1
            ElseIf c = ")"c Then
                If level > 0 Then level -= 1
            ElseIf level = 0 Then
                result(length) = c
                length += 1
            End If
        Next

        ' Builds the string from only the filled part of the array.
        Return New String(result, 0, length)
    End Function

    ''' <summary>
    ''' Unlike the Double and Decimal versions, this one also sets Errore when the text cannot be
    ''' parsed. IsLongTollerante_EsaDecSeparatori depends on that. Single keeps only about 7
    ''' significant digits.
    ''' </summary>
    Public Function ValVirgoleSingle(ByVal stringa As String, Optional ByRef Errore As Boolean = False) As Single
        Errore = False
        If stringa Is Nothing Then
            Errore = True
            ValVirgoleSingle = 0
        Else
            stringa = stringa.Replace(",", ".")
            If stringa.Contains("(") Then
                stringa = RimuoviContenutoParentesi(stringa)
            End If

            Select Case stringa
                Case ""
                    ValVirgoleSingle = 0

                Case Else
                    Try
                        ValVirgoleSingle = Single.Parse(stringa, NumberStyles.Float, CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        Errore = True
                        ValVirgoleSingle = 0
                    End Try
            End Select
        End If


    End Function


    ''' <summary>
    ''' In VB string comparison Nothing equals "", so Nothing takes the first case and gives 0
    ''' instead of throwing.
    ''' </summary>
    Public Function SafeLen(ByVal stringa As String) As Integer

        Select Case stringa
            Case ""
                SafeLen = 0
            Case Else
                SafeLen = Len(stringa)
        End Select

    End Function

    ''' <summary>
    ''' Returns True when the text reads, in any of the binary, hex or decimal forms, as a whole
    ''' number that fits in a Long. Examples: "abc" gives 0 and the Single re-read sets Errore, so
    ''' the result is False; "0" re-reads cleanly, so True; "12,0" gives 12, so True.
    ''' </summary>
    Public Function IsLongTollerante_EsaDecSeparatori(Value As String) As Boolean

        Dim doublevalue As Double
        Dim errore As Boolean
        doublevalue = ValTollerante_BinEsaDecSeparatori(Value, errore)
        ' The Double reading gives 0 without Errore for text that is no number; the Single one sets it.
        If doublevalue = 0 AndAlso Not (ValidBinary(Trim(Value)) OrElse ValidEsa0x(Trim(Value)) OrElse ValidEsaFinalh(Trim(Value))) Then ValVirgoleSingle(Trim(Value), errore)

        If errore Then Return False

        'controllo se non ha parte decimale
        Try

            ' CLng rounds, so equality holds only without a fraction: for 3.5, CLng gives 4, which
            ' differs, so the result is False. A value outside the Long range makes CLng throw,
            ' and the catch returns False.
            If doublevalue = CLng(doublevalue) Then Return True
        Catch
            Return False
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Cleans with both flags False, so leading control characters are skipped and the first later
    ''' one ends the text. Only &amp;, &lt; and &gt; are escaped; double quotes and apostrophes pass
    ''' through unchanged.
    ''' </summary>
    Public Function PULISCI_STRINGA_PER_XML(ByVal STRINGA_IN As String) As String
        Dim text As String = PULISCI_STRINGA(STRINGA_IN, False, False)
        ' The ampersand must be replaced first, otherwise the ampersands of &lt; and &gt; would be
        ' escaped again. The text is also cut at its first control character, including a line
        ' break.
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

    ''' <summary>
    ''' Removes control characters and the two code points 65279 and 65533. With
    ''' KeepAllGoodCharacters False, the first such character met after some text has been kept ends
    ''' the scan: "ab&lt;TAB&gt;cd" gives "ab". With True, every such character is removed instead:
    ''' "abcd". KeepLineFeed exempts CR and LF from both removal and the cut. Nothing or empty input
    ''' gives "".
    ''' </summary>
    Public Function PULISCI_STRINGA(ByVal STRINGA_IN As String, Optional KeepAllGoodCharacters As Boolean = False, Optional KeepLineFeed As Boolean = False) As String
        If String.IsNullOrEmpty(STRINGA_IN) Then Return String.Empty

        ' The capacity is the input length because the output can never be longer.
        Dim sb As New StringBuilder(STRINGA_IN.Length) ' preallocazione

        For Each c As Char In STRINGA_IN
            ' When KeepLineFeed is set, CR and LF are kept outright; all other control characters
            ' are still tested and discarded.
            Dim scartare As Boolean = If(KeepLineFeed AndAlso (c = ControlChars.Cr OrElse c = ControlChars.Lf), False,
                                         Char.IsControl(c) OrElse c = ChrUNICODE(65279) OrElse c = ChrUNICODE(65533))
            If Not scartare Then
                sb.Append(c)
            ElseIf Not KeepAllGoodCharacters AndAlso sb.Length > 0 Then
                Exit For
            End If
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Same rules as PULISCI_STRINGA, but it also discards characters that encodingFiltro cannot
    ''' encode; with Nothing it falls back to PULISCI_STRINGA. With ASCII and default flags,
    ''' "caffè!" gives "caff" because the cut comes at the first rejected character; with
    ''' KeepAllGoodCharacters it gives "caff!".
    ''' </summary>
    Public Function PULISCI_STRINGA_ENCODING(ByVal STRINGA_IN As String, encodingFiltro As Encoding, Optional KeepAllGoodCharacters As Boolean = False, Optional KeepLineFeed As Boolean = False) As String
        If String.IsNullOrEmpty(STRINGA_IN) Then Return String.Empty
        If encodingFiltro Is Nothing Then Return PULISCI_STRINGA(STRINGA_IN, KeepAllGoodCharacters, KeepLineFeed) ' fallback se nullo

        ' Works on a clone so that setting the fallback below does not change the caller's
        ' Encoding. Shared instances such as Encoding.ASCII are read-only, and setting a fallback
        ' on them would throw.
        Dim encodingControllo As Encoding = CType(encodingFiltro.Clone(), Encoding)
        ' The exception fallback makes GetByteCount throw on a character it cannot encode instead
        ' of substituting a replacement byte. CaratteriCodificabili detects rejected characters by
        ' that exception.
        encodingControllo.EncoderFallback = EncoderFallback.ExceptionFallback

        Dim caratteri() As Char = STRINGA_IN.ToCharArray()
        Dim sb As New StringBuilder(caratteri.Length)
        Dim indice As Integer = 0

        While indice < caratteri.Length
            Dim c As Char = caratteri(indice)
            Dim lunghezza As Integer = 1
            ' A valid surrogate pair is tested and copied as one unit, so a character outside the
            ' Basic Multilingual Plane is judged whole. A lone surrogate is tested on its own.
            If Char.IsHighSurrogate(c) AndAlso indice + 1 < caratteri.Length AndAlso Char.IsLowSurrogate(caratteri(indice + 1)) Then
                lunghezza = 2
            End If

            Dim scartare As Boolean = If(KeepLineFeed AndAlso (c = ControlChars.Cr OrElse c = ControlChars.Lf), False,
                                         Char.IsControl(c) OrElse c = ChrW(65279) OrElse c = ChrW(65533) OrElse
                                         Not CaratteriCodificabili(encodingControllo, caratteri, indice, lunghezza))
            If Not scartare Then
                sb.Append(caratteri, indice, lunghezza)
            ElseIf Not KeepAllGoodCharacters AndAlso sb.Length > 0 Then
                Exit While
            End If

            ' Advances by 1 or 2 so the second half of a pair is never visited by itself.
            indice += lunghezza
        End While

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Decodes the bytes with encodingFiltro, or with UTF-8 when it is Nothing, and then filters
    ''' them. The original encodingFiltro is what gets passed on, so with Nothing the bytes are read
    ''' as UTF-8 but filtered only by the PULISCI_STRINGA rules.
    ''' </summary>
    Public Function PULISCI_STRINGA_ENCODING(BYTES_IN() As Byte, encodingFiltro As Encoding, Optional KeepAllGoodCharacters As Boolean = False, Optional KeepLineFeed As Boolean = False) As String
        If BYTES_IN Is Nothing OrElse BYTES_IN.Length = 0 Then Return String.Empty

        Dim defaultEncoding As Encoding = encodingFiltro
        If defaultEncoding Is Nothing Then defaultEncoding = Encoding.UTF8 ' default coerente

        Return PULISCI_STRINGA_ENCODING(defaultEncoding.GetString(BYTES_IN), encodingFiltro, KeepAllGoodCharacters, KeepLineFeed)

    End Function

    ''' <summary>
    ''' Returns True when the characters at indice can be encoded. It relies on the caller having
    ''' set EncoderFallback.ExceptionFallback; only EncoderFallbackException counts as "not
    ''' encodable", and any other exception propagates.
    ''' </summary>
    Private Function CaratteriCodificabili(encodingControllo As Encoding, caratteri() As Char, indice As Integer, conteggio As Integer) As Boolean
        Try
            encodingControllo.GetByteCount(caratteri, indice, conteggio)
            Return True
        Catch ex As EncoderFallbackException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every occurrence of CARANUM, comparing case-sensitively. Len(Nothing) is 0, so
    ''' Nothing gives "".
    ''' </summary>
    Public Function PULISCI_STRINGA_DA_CARATTERE(ByVal STRINGA_IN As String, ByVal CARANUM As Char) As String
        Dim sb As New StringBuilder
        Dim CAR As Char
        For i As Integer = 0 To Len(STRINGA_IN) - 1
            CAR = STRINGA_IN.Substring(i, 1)
            If CAR <> CARANUM Then sb.Append(CAR)
        Next
        PULISCI_STRINGA_DA_CARATTERE = sb.ToString
    End Function

    Public Function PULISCI_STRINGA_ROWHEADER(STRINGA_IN As String) As String
        If String.IsNullOrEmpty(STRINGA_IN) Then Return String.Empty


        ' Dividi la stringa in righe per tutti i possibili terminatori comuni
        Dim lines() As String = STRINGA_IN.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.None)
        ' Removes at most one leading tab per line: "<TAB><TAB>A" becomes "<TAB>A". The lines are
        ' then rejoined with Environment.NewLine, so mixed line endings come out uniform.
        For i As Integer = 0 To lines.Length - 1
            Dim lineacambiata = lines(i)
            ' Rimuove il carattere iniziale se è TAB
            If lineacambiata.StartsWith(vbTab) Then
                lines(i) = lineacambiata.Substring(1)
            End If
        Next

        ' Ricostruisci la stringa unendo le righe con Environment.NewLine
        Return String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' Uses the VB Like operator, so b is a pattern with ?, *, # and [charlist]; whether case
    ''' counts depends on the project's Option Compare setting.
    ''' </summary>
    Public Function Likely(a As String, b As String) As Boolean
        Return a Like b
    End Function

    Public Function BoolString(bolla As Boolean) As String
        If bolla Then Return Boolean.TrueString Else Return Boolean.FalseString
    End Function

    ''' <summary>
    ''' Throws FormatException for text that is not valid Base64. The bytes are read as UTF-8, which
    ''' matches what ToBase64 writes, so the two round-trip.
    ''' </summary>
    Public Function FromBase64(Base64 As String) As String
        Dim data() As Byte = Convert.FromBase64String(Base64)
        Return System.Text.Encoding.UTF8.GetString(data)
    End Function

    Public Function ToBase64(plainText As String) As String
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(plainText))
    End Function

    ''' <summary>
    ''' Any failure of the CStr conversion, for example on an object with no string conversion,
    ''' gives "" instead of an exception.
    ''' </summary>
    Public Function StringaDaVariant(Vals As Object) As String
        Try
            Return CStr(Vals)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A DBNull field gives "". Any other value goes through the implicit late-bound conversion to
    ''' String, and an unknown column name throws from the DataRow indexer.
    ''' </summary>
    Public Function StringaNonNull(ricordo As System.Data.DataRow, nomeCampo As String) As String

        If IsDBNull(ricordo(nomeCampo)) Then Return ""

        Return ricordo(nomeCampo)

    End Function

    ''' <summary>
    ''' Both Nothing and DBNull give ""; any other value is converted implicitly to String.
    ''' </summary>
    Public Function StringaNonNull(stringa As Object) As String

        If (stringa Is Nothing) OrElse (IsDBNull(stringa)) Then Return ""
        Return stringa
    End Function

    Public Sub SostituisciStringa(ByRef Complessiva As String, vecchia As String, nuova As String)
        ' The compare is case-sensitive, so only identical old and new text skips the
        ' replacement.
        If String.Compare(vecchia, nuova, False) = 0 Then Exit Sub
        ' An empty or Nothing Complessiva is left as it is. vecchia must not be empty or Nothing,
        ' because String.Replace rejects it; the one exception is when vecchia and nuova are
        ' equal, since the early exit comes first.
        If StringaNonNull(Complessiva) Is "" Then Exit Sub
        Complessiva = Complessiva.Replace(vecchia, nuova)

    End Sub

    ''' <summary>
    ''' Replaces only the first occurrence: ("a-b-c", "-", "+") gives "a+b-c". The comparison at the
    ''' start ignores case, so when old and new text differ only in case ("abc" to "ABC") nothing is
    ''' replaced.
    ''' </summary>
    Public Sub SostituisciStringaUnaVolta(ByRef Complessiva As String, vecchia As String, nuova As String)
        If String.Compare(vecchia, nuova, True) = 0 Then Exit Sub

        Dim PRIMA As String = ""
        Dim DOPO As String = ""
        ' IndexOf(String) without a StringComparison uses the current culture's comparison rules.
        Dim POSIZIONE0 = Complessiva.IndexOf(vecchia)
        If POSIZIONE0 > -1 Then
            ' PRIMA and DOPO stay "" when the match touches either end, so Substring is never
            ' called out of range.
            If POSIZIONE0 > 0 Then PRIMA = Complessiva.Substring(0, POSIZIONE0)
            If POSIZIONE0 + vecchia.Length < Complessiva.Length Then DOPO = Complessiva.Substring(POSIZIONE0 + vecchia.Length)
            Complessiva = PRIMA + nuova + DOPO
        End If

    End Sub


    ''' <summary>
    ''' "MAX" writes the shortest round-trip text and expands any exponent into plain digits. Other
    ''' format strings go through VB Format in the current culture. Every comma in the result is
    ''' then made a point, group separators included. Any exception gives "0".
    ''' </summary>
    Public Function FORMATTA_VALORE(ByVal VALORE As Double, ByVal Stringa_Formattazione As String) As String

        Dim stringa As String
        Try
            If "MAX" = Stringa_Formattazione Then
                stringa = Trim(VALORE.ToString("R", System.Globalization.CultureInfo.InvariantCulture))

                If stringa.Contains("E") Then
                    'formato E
                    Dim v() As String = Split(stringa, "E")
                    If v.Length = 2 Then
                        ' Convert.ToInt32 accepts the signed exponent text such as "-05" or "+20".
                        Dim myexp As Integer = Convert.ToInt32(v(1))
                        Dim segno As String = ""
                        If v(0).StartsWith("-") Then
                            segno = "-"
                            v(0) = v(0).Substring(1)
                        End If
                        v(0) = v(0).Replace(".", "")
                        ' Negative exponent: 1.5E-05 gives mantissa digits "15" and 4 zeros after
                        ' "0.", so "0.000015". Positive: 1.2345E+20 pads "12345" with 20 zeros and
                        ' keeps 21 digits, so "123450000000000000000".
                        If Math.Sign(myexp) = -1 Then
                            'negativo
                            stringa = segno & "0." & New String("0", -myexp - 1) & v(0)
                        Else
                            v(0) = v(0) + New String("0", myexp)
                            stringa = segno & v(0).Substring(0, myexp + 1)
                        End If

                    End If
                End If
            Else
                stringa = Trim(Format(VALORE, Stringa_Formattazione))
            End If


        Catch ex As Exception
            stringa = "0"
        End Try
        stringa = stringa.Replace(",", ".")
        Return stringa

    End Function

    ''' <summary>
    ''' Trailing zeros, and then a point left dangling, are removed only when the text has a point,
    ''' so "100" keeps its zeros. Leading zeros are removed in every case, and "0" is put back
    ''' before a leading point. Traces: "00120.500" gives "120.5"; "0.5" gives ".5" and then "0.5";
    ''' "0.000" becomes "0" and then "".
    ''' </summary>
    Public Function TOGLI_ZERI_INIZIALI_E_FINALI(stringaIniziale As String) As String

        Dim indicePunto As Integer

        'elimina gli zeri finali
        Dim stringa As String = stringaIniziale
        Dim zero() As Char = {"0"}
        If stringa.Contains(".") Then
            indicePunto = stringa.IndexOf(".")
            'Elimina gli zeri finali
            stringa = stringa.TrimEnd(zero)
            'Dopo aver eliminato tutti gli zeri finali  e ne è rimasto uno di troppo che viene tolto qui
            Dim punto() As Char = {"."}
            If stringa.EndsWith(".") Then stringa = stringa.TrimEnd(punto)
        End If

        stringa = stringa.TrimStart(zero)
        If stringa.StartsWith(".") Then stringa = "0" & stringa
        TOGLI_ZERI_INIZIALI_E_FINALI = stringa

    End Function

    ''' <summary>
    ''' Works with 1-based positions. It finds D1 from partenzaBase1, then the first D2 after D1,
    ''' and returns the text between them together with its 1-based first and last positions.
    ''' Example: "x[ab]y" with "[" and "]" from 1 gives "ab", 3 and 4. If either delimiter is
    ''' missing or the base is empty, the outputs are "", 0 and 0. Adjacent delimiters give "" with
    ''' the end one less than the start.
    ''' </summary>
    Public Sub EstrapolaStringaFraDelimitatori(ByVal partenzaBase1 As Integer, ByVal baseCorretto As String, ByVal D1Corretto As String, ByVal D2Corretto As String, ByRef risultato As String,
                                               ByRef inizioBase1 As Integer, ByRef fineBase1 As Integer, ByVal comparisontype As System.StringComparison)

        Dim posIN As Integer
        Dim posFIN As Integer

        risultato = ""
        inizioBase1 = 0
        fineBase1 = 0
        If StringaNonNull(baseCorretto) Is "" Then Exit Sub

        ' A start of 0 is treated as 1, because IndexOf takes the start minus 1.
        If partenzaBase1 = 0 Then partenzaBase1 = 1

        posIN = baseCorretto.IndexOf(D1Corretto, partenzaBase1 - 1, comparisontype)

        If posIN = -1 Then Exit Sub

        posFIN = baseCorretto.IndexOf(D2Corretto, posIN + D1Corretto.Length, comparisontype)

        If posFIN = -1 Then Exit Sub

        inizioBase1 = posIN + D1Corretto.Length
        fineBase1 = posFIN - 1
        risultato = baseCorretto.Substring(inizioBase1, fineBase1 - inizioBase1 + 1)
        inizioBase1 = inizioBase1 + 1
        fineBase1 = fineBase1 + 1

    End Sub

    ''' <summary>
    ''' Works with 0-based positions. Unlike EstrapolaStringaFraDelimitatori, last is searched from
    ''' the start of total, not after first: "a)b(c)" with "(" and ")" finds ")" at 1, before the
    ''' opening delimiter, and returns "". On failure the ByRef positions keep whatever values were
    ''' reached: -1, or a start already advanced past first.
    ''' </summary>
    Public Function EstrapolaStringaFraDelimitatoriSemplificato(ByVal total As String, ByVal first As String, ByVal last As String, ByRef inizioBase0 As Integer, ByRef fineBase0 As Integer) As String

        Dim risultato As String
        risultato = ""
        inizioBase0 = total.IndexOf(first)
        If inizioBase0 < 0 Then Return risultato
        inizioBase0 += first.Length


        fineBase0 = total.IndexOf(last)
        If fineBase0 < 0 Then Return risultato

        ' fineBase0 is made the index of the last character before the delimiter: "<a>" gives
        ' start 1 and end 1, so "a".
        fineBase0 -= 1
        If fineBase0 < inizioBase0 Then Return risultato

        risultato = total.Substring(inizioBase0, fineBase0 - inizioBase0 + 1)
        EstrapolaStringaFraDelimitatoriSemplificato = risultato


    End Function


    ''' <summary>
    ''' Formats with up to DECIMALI decimals, rounding and dropping trailing zeros through the
    ''' "0.###..." pattern in the current culture: 3.14159 with 2 gives "3.14". With the default "."
    ''' any comma becomes a point; any other Virgola replaces points instead. DECIMALI of 0 or less
    ''' gives a whole number.
    ''' </summary>
    Public Function NUM_to_STRINGA_decimali_significativi(ByVal NUMERO As Double, Optional ByVal DECIMALI As Short = 10, Optional ByVal Virgola As String = ".") As String
        If DECIMALI > 0 Then
            NUM_to_STRINGA_decimali_significativi = NUMERO.ToString("0." & New String("#", DECIMALI))
            If Virgola = "." Then
                NUM_to_STRINGA_decimali_significativi = NUM_to_STRINGA_decimali_significativi.Replace(",", Virgola)
            Else
                NUM_to_STRINGA_decimali_significativi = NUM_to_STRINGA_decimali_significativi.Replace(".", Virgola)
            End If
        Else
            NUM_to_STRINGA_decimali_significativi = NUMERO.ToString("0")
        End If

    End Function

    ''' <summary>
    ''' Always writes exactly DECIMALI decimals with at least one integer digit and no group
    ''' separators, then turns commas into points: 2.5 with 3 gives "2.500".
    ''' </summary>
    Public Function NUM_to_STRINGA_decimali(ByVal NUMERO As Double, ByVal DECIMALI As Short) As String
        Dim MyMain As String = ""
        Dim MyMain1 As String = ""
        Dim SEPARATO As Short
        MyMain1 = "#############0"
        If DECIMALI > 0 Then
            MyMain1 = MyMain1 + "."
            MyMain1 = MyMain1 & New String("0", DECIMALI)
        End If

        MyMain = Trim(Format(NUMERO, MyMain1))

        While (InStr(MyMain, ",")) > 0
            SEPARATO = InStr(MyMain, ",")
            Mid(MyMain, SEPARATO, 1) = "."
        End While
        NUM_to_STRINGA_decimali = MyMain

    End Function


    Public Function NUM_to_STRINGA_formato(ByVal NUMERO As Double, ByVal formato As String) As String
        ' Commas in the format are made points first, so "0,00" is read as two decimals, not as
        ' grouping, and the output comma is then made a point: 1.5 gives "1.50" in any culture.
        formato = Replace(formato, ",", ".")
        NUM_to_STRINGA_formato = Replace(Trim(Format(NUMERO, formato)), ",", ".")
    End Function

    ''' <summary>
    ''' Same as the Double overload, except that an empty format uses Decimal.ToString in the
    ''' current culture, again with commas turned into points.
    ''' </summary>
    Public Function NUM_to_STRINGA_formato(ByVal NUMERO As Decimal, ByVal formato As String) As String
        formato = Replace(formato, ",", ".")
        NUM_to_STRINGA_formato = ""

        If String.IsNullOrEmpty(formato) Then
            NUM_to_STRINGA_formato = NUMERO.ToString
        Else
            NUM_to_STRINGA_formato = Trim(Format(NUMERO, formato))
        End If

        NUM_to_STRINGA_formato = Replace(NUM_to_STRINGA_formato, ",", ".")
    End Function

    ''' <summary>
    ''' Valid means BIN_TO_ESA produces hex text, so the rules of that function define what counts
    ''' as binary.
    ''' </summary>
    Public Function ValidBinary(ByVal stringa As String) As Boolean
        Return BIN_TO_ESA(stringa) <> ""
    End Function

    ''' <summary>
    ''' Reads text that ends in a lowercase "b" and holds nibbles separated by points; it returns
    ''' uppercase hex digits, or "" if the form is wrong. The first group may be shorter than 4 and
    ''' is zero-padded; every later group must have exactly 4 digits. Examples: "101b" is padded to
    ''' "0101" and gives "5"; "1.1010b" gives "0001.1010" and then "1A"; "10100b" gives "". An
    ''' uppercase "B" suffix is not accepted.
    ''' </summary>
    Public Function BIN_TO_ESA(ByVal StringaBin_in As String) As String
        Dim I As Short
        Dim PEZZO4 As String
        Dim BIN_OUT4 As String
        Dim ESA_PART As String
        'Controllo che sia un binario
        Dim StringaBin As String = Trim(StringaBin_in)
        ESA_PART = ""
        BIN_TO_ESA = ""
        BIN_OUT4 = ""
        If Len(StringaBin) < 2 Then Exit Function
        If Right(StringaBin, 1) <> "b" Then Exit Function

        StringaBin = Left(StringaBin, Len(StringaBin) - 1)

        If Len(StringaBin) < 4 Then
            StringaBin = New String("0", 4 - Len(StringaBin)) + StringaBin
        Else
            Dim Sp_a_punto() As String = Split(StringaBin, ".")
            If Sp_a_punto.Length > 1 Then
                'Sp_a_punto(0) deve essere allungato come se fosse un BIn
                If Len(Sp_a_punto(0)) < 4 Then
                    ' The padding is put at the front of the whole text, which works because the
                    ' short group is always the first.
                    StringaBin = New String("0", 4 - Len(Sp_a_punto(0))) + StringaBin
                End If

                'Sp_a_punto(1) e successivi devono essere di  4 
                For j As Integer = 1 To UBound(Sp_a_punto)
                    If Len(Sp_a_punto(j)) <> 4 Then
                        ' Setting "00000" makes the loop fail: it reads one nibble, then a length
                        ' of 5 falls into the "less than 9" exit and returns "".
                        StringaBin = "00000"
                        Exit For
                    End If
                Next
            End If
        End If


        ' Each pass reads the first 4 characters, then drops 5, the nibble plus the separator
        ' position after it. So a text of 5 to 8 characters without points ends in "", and exactly
        ' 4 left ends the loop.
        For I = 1 To Len(StringaBin) - 1 Step 4
            If Len(StringaBin) >= 4 Then
                PEZZO4 = Left(StringaBin, 4)
            Else
                BIN_TO_ESA = ""
                Exit Function
            End If


            Select Case PEZZO4
                Case "0000"
                    BIN_OUT4 = "0"
                Case "0001"
                    BIN_OUT4 = "1"
                Case "0010"
                    BIN_OUT4 = "2"
                Case "0011"
                    BIN_OUT4 = "3"
                Case "0100"
                    BIN_OUT4 = "4"
                Case "0101"
                    BIN_OUT4 = "5"
                Case "0110"
                    BIN_OUT4 = "6"
                Case "0111"
                    BIN_OUT4 = "7"
                Case "1000"
                    BIN_OUT4 = "8"
                Case "1001"
                    BIN_OUT4 = "9"
                Case "1010"
                    BIN_OUT4 = "A"
                Case "1011"
                    BIN_OUT4 = "B"
                Case "1100"
                    BIN_OUT4 = "C"
                Case "1101"
                    BIN_OUT4 = "D"
                Case "1110"
                    BIN_OUT4 = "E"
                Case "1111"
                    BIN_OUT4 = "F"
                ' Any character other than 0 or 1 in a nibble makes the whole result "".
                Case Else
                    BIN_TO_ESA = ""
                    Exit Function

            End Select
            ESA_PART = ESA_PART & BIN_OUT4

            If Len(StringaBin) < 4 Then
                BIN_TO_ESA = ""
                Exit Function
            ElseIf Len(StringaBin) = 4 Then
                Exit For
            ElseIf Len(StringaBin) > 4 Then
                If Len(StringaBin) < 9 Then
                    BIN_TO_ESA = ""
                    Exit Function
                Else
                    StringaBin = Right(StringaBin, Len(StringaBin) - 5)
                End If
            End If


        Next I

        BIN_TO_ESA = ESA_PART
    End Function


    ''' <summary>
    ''' Rounds to a whole number, left-pads it with zeros to zeri characters and keeps the last zeri
    ''' characters: (42, 5) gives "00042" and (123456, 3) gives "456". A zeri of 0 gives "".
    ''' </summary>
    Public Function StriZeri(ByVal VALORE As Double, ByVal zeri As Byte) As String
        StriZeri = Right(New String("0", CInt(zeri)) + NUM_to_STRINGA_decimali_significativi(VALORE, 0, "."), zeri)
    End Function

    ''' <summary>
    ''' Formats the Single 1.2 in the current culture and takes the second character, the culture's
    ''' decimal separator. SeparatoreDecimali does the same with CStr.
    ''' </summary>
    Public Function GET_SEPARATORE() As String
        GET_SEPARATORE = Mid(Format(1.2!, ""), 2, 1)
    End Function

    ''' <summary>
    ''' Returns True as soon as one character of sospettato is missing from chiaveok. An empty
    ''' sospettato gives False, and an empty chiaveok gives True for any character, because InStr
    ''' then returns 0.
    ''' </summary>
    Public Function Caratteri_proibiti(ByVal sospettato As String, ByVal chiaveok As String) As Boolean
        'c'è una stringa sospettata (sospettato). 
        'Accettiamo solo caratteri permessi (chiaveok caratteri fondamentali nella nomenclatura). 
        'Se trovo un carattere non contenuto in chiaveok  la funzione da true
        Dim singolo As String
        Dim A As Short
        For A = 1 To Len(sospettato)
            singolo = Mid(sospettato, A, 1)
            If InStr(chiaveok, singolo) = 0 Then
                Caratteri_proibiti = True
                Exit Function
            End If

        Next
        Caratteri_proibiti = False

    End Function


    ''' <summary>
    ''' Removes the character at a 1-based position: ("abcd", 2) gives "acd". Positions of 0 or
    ''' less, and positions past the end, return the text unchanged, because PRIMA or DOPO then
    ''' covers all of it.
    ''' </summary>
    Public Function EliminaCarattereX(ByVal Complessiva As String, ByVal POSIZIONE As Integer) As String
        'tolgo il POSIZIONEsimo carattere della stringa
        Dim PRIMA, DOPO As String
        Dim myPosizione As Integer
        myPosizione = POSIZIONE
        If myPosizione > 1 Then
            PRIMA = Left(Complessiva, myPosizione - 1)
        Else
            PRIMA = ""
        End If


        If myPosizione < Len(Complessiva) Then
            DOPO = Right(Complessiva, Len(Complessiva) - myPosizione)
        Else
            DOPO = ""
        End If

        EliminaCarattereX = PRIMA + DOPO
    End Function

    ''' <summary>
    ''' Nothing compares equal to "", so Nothing gives "". StringaDaEliminare must not be empty,
    ''' because String.Replace rejects that.
    ''' </summary>
    Public Function EliminaStringaDaStringa(ByVal Complessiva As String, ByVal StringaDaEliminare As String) As String
        Select Case Complessiva
            Case ""
                EliminaStringaDaStringa = ""
            Case Else
                EliminaStringaDaStringa = Complessiva.Replace(StringaDaEliminare, "")
        End Select

    End Function

    Public Function TrUcase(ByVal Stringa As String) As String
        TrUcase = Trim(UCase(Stringa))
    End Function

    ''' <summary>
    ''' Optional sign, digits with at most one point, at least one digit; trailing CR or LF is
    ''' allowed but no spaces or exponent. "5." and ".5" pass, "." fails.
    ''' </summary>
    Private Const re_decimal As String = "^[+-]?(?:\d+\.?\d*|\d*\.?\d+)[\r\n]*$"
    Private Const ro_decimal As RegexOptions = RegexOptions.Compiled
    Private decimal_re As New Regex(re_decimal, ro_decimal)

    Public Function ValidDecimal(ByVal stringa As String) As Boolean
        If stringa Is Nothing Then Return False
        ' Turning commas into points first lets "1,4" pass the same pattern as "1.4".
        stringa = stringa.Replace(",", ".") '#errore trovato con stringa in formato decimale VB=1,4 che viene invalidata.
        Return decimal_re.IsMatch(stringa)
    End Function

    ''' <summary>
    ''' An optional run of "0" and "#", a mandatory "0", then optionally "." and one or more "0" or
    ''' "#". "#0.00" and "0" pass; "#.00" fails because a "0" must come just before the point, and
    ''' "0." fails because at least one placeholder must follow it.
    ''' </summary>
    Private Const re_formato As String = "^(?<First>[0\#]*)(?<Second>0)(?<Third>|\.{1}[0\#]+)$"
    Private Const ro_formato As RegexOptions = RegexOptions.Compiled
    Private formato_re As New Regex(re_formato, ro_formato)

    Public Function FormatoCorretto(ByVal formato As String) As Boolean

        'isEmpty
        Select Case formato
            Case ""
                Return False
        End Select

        Return formato_re.IsMatch(formato)
    End Function

    ''' <summary>
    ''' A C-style identifier: a letter or underscore, then letters, digits or underscores.
    ''' </summary>
    Private Const NormalizzaNomeC_re_alto As String = "^[a-zA-Z_][a-zA-Z0-9_]*$"
    Private Const NormalizzaNomeC_ro_alto As RegexOptions = RegexOptions.Compiled
    Private NormalizzaNomeC_alto_re As New Regex(NormalizzaNomeC_re_alto, NormalizzaNomeC_ro_alto)


    ''' <summary>
    ''' Returns True when the name is unacceptable: empty, starting or ending with ".", containing
    ''' "..", or starting with "-". Each dot-separated segment must also survive NormalizzaNome and
    ''' then be an identifier. Because NormalizzaNome takes the array element ByRef, the identifier
    ''' test sees the segment with its bracket suffixes already stripped: "tab[3].col" is accepted,
    ''' "1abc" is rejected.
    ''' </summary>
    Public Function NomeErrato(ByVal NomeDtb As String) As Boolean
        'ritorna true se il nome è errato
        NomeErrato = False
        If NomeDtb IsNot "" Then
            If NomeDtb.StartsWith(".") Or NomeDtb.EndsWith(".") Or NomeDtb.Contains("..") Or NomeDtb.StartsWith("-") Then
                NomeErrato = True
                Exit Function
            End If

            Dim NomeSegmenti() As String
            NomeSegmenti = Split(NomeDtb, ".")
            Dim ID As Integer
            For ID = 0 To NomeSegmenti.Length - 1
                If NormalizzaNome(NomeSegmenti(ID)) Then
                    If Not (NormalizzaNomeC_alto_re.IsMatch(NomeSegmenti(ID))) Then
                        NomeErrato = True
                        Exit Function
                    End If
                Else
                    NomeErrato = True
                    Exit Function
                End If
            Next
            NomeErrato = False
        Else
            NomeErrato = True
        End If


    End Function

    ''' <summary>
    ''' Strips trailing bracket suffixes, one after another, from the ByRef text: "a[1]" becomes "a"
    ''' and gives True. Text without brackets passes unchanged. It returns False for a bracket at
    ''' the first position, for text with brackets that does not end in "]", for empty brackets, and
    ''' for contents that are neither all digits nor a letter followed by letters and digits.
    ''' </summary>
    Private Function NormalizzaNome(ByRef stringa As String) As Boolean
        'Questa funzione agisce sui alcuni caratteri speciali in cui è stato suddiviso il nome originariamente.
        'Come carattere separatore deve esserci un punto.
        ' Normalizza i nomi che arrivano dalle parti operative togliendo eventuali parentesi quadre iniziali e finali.
        ' Il parametro è palesemente in byRef.
        ' La funzione torna false se i nomi non sono accettabili
        Dim PosQuadreA As Integer
        Dim PosQuadreC As Integer
        PosQuadreA = InStr(stringa, "[")
        PosQuadreC = InStr(stringa, "]")

        If PosQuadreA = 0 And PosQuadreC = 0 Then
            'Non ci sono parentesi
            Return True
        ElseIf PosQuadreA = 1 Or PosQuadreC = 1 Then
            'Le parentesi non possono trovarsi nella prima posizione
            Return False
        End If

        'Le parentesi devono essere entrambe trovate o entrambe prima false
        If Not stringa.EndsWith("]") Then
            Return False
        End If

        'Si arriva qui solo se la parentesi quadra di chiusura è la prima da destra
        Dim PosC As Integer
        Dim PosA As Integer
        Dim nome As String
        Do While stringa.EndsWith("]") 'iterativo per gestire casi come main.[b [drfd]"]"
            PosC = 0
            PosA = 0
            nome = ""
            ' Scans from the right. "]" records the end of the contents and "[" their start. After
            ' each strip the string is shortened to end just before that "[", so the remaining
            ' indices of the loop still fall inside it.
            For n As Integer = stringa.Length - 1 To 0 Step -1
                Select Case stringa(n)
                    Case "]"
                        PosC = n - 1
                    Case "["
                        PosA = n + 1
                        'substring errato è fuori dalla sringa  (cast)
                        If PosC - PosA + 1 <= 0 Then
                            Return False
                        End If

                        nome = stringa.Substring(PosA, PosC - PosA + 1)
                        If Not psre_dd.IsMatch(nome) And Not psre_lh.IsMatch(nome) Then
                            Return False
                        End If

                        stringa = Left(stringa, stringa.Length - (nome.Length + 2))
                        PosC = 0
                        PosA = 0

                End Select
            Next
        Loop

        ' Both markers are reset after each strip, so a leftover nonzero value means a bracket
        ' that was never paired during the scan.
        Return PosC = 0 And PosA = 0

    End Function

    ''' <summary>
    ''' These two patterns check bracket contents in NormalizzaNome: an all-digit index, or a word
    ''' that starts with a letter and contains no underscore.
    ''' </summary>
    Private Const labelSintaxErrorreg_dd As String = "^\d+$"
    Private Const psro_dd As RegexOptions = RegexOptions.Compiled

    Private psre_dd As New Regex(labelSintaxErrorreg_dd, psro_dd)
    Private Const labelSintaxErrorreg_lh As String = "^[a-zA-Z][a-zA-Z0-9]*$"
    Private Const psro_lh As System.Text.RegularExpressions.RegexOptions = System.Text.RegularExpressions.RegexOptions.Compiled
    Private psre_lh As New System.Text.RegularExpressions.Regex(labelSintaxErrorreg_lh, psro_lh)

    ''' <summary>
    ''' Hex already omits leading zeros. Trimming turns Hex(0) = "0" into "", and the check that
    ''' follows puts "0" back. 255 gives "FF".
    ''' </summary>
    Public Function HEX_From_Dec(ByVal DATO As ULong) As String
        'conversione non in complemento a 2, funziona solo per numeri positivi
        Dim MyMain As String
        Try
            MyMain = Hex(DATO)
            MyMain = MyMain.TrimStart(CChar("0"))
            If MyMain = "" Then MyMain = "0"
            HEX_From_Dec = MyMain
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function HEX_From_Dec(ByVal DATO As BigInteger) As String
        'conversione non in complemento a 2, funziona solo per numeri positivi
        Dim MyMain As String
        Try
            ' For positive values, BigInteger "X" formatting can add a leading 0 to keep the sign
            ' bit clear: 255 gives "0FF", which the trim turns into "FF".
            MyMain = DATO.ToString("X")
            MyMain = MyMain.TrimStart(CChar("0"))
            If MyMain = "" Then MyMain = "0"
            HEX_From_Dec = MyMain
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Accepts only uppercase hex digits. The mask removes every other character, so any difference
    ''' from the input means an invalid character and gives "". An odd length gives an empty byte
    ''' array and therefore "". The bytes are decoded as UTF-8 up to the first zero byte, so
    ''' "414200" decodes only the bytes 0x41 and 0x42.
    ''' </summary>
    Public Function STRING_FROM_HEX(ByVal Stringaesa As String, ByVal NByte As Integer) As String

        Dim MyMain As String = ""

        'accettiamo solo cifre esadecimali maiuscole, senza 0x iniziale
        If MASCHERA_INPUT_STRINGA_CUSTOM(Stringaesa, "0123456789ABCDEF", "") <> Stringaesa Then Return MyMain


        Dim hx() As Byte = HexStringToByteArray(Stringaesa)
        Dim terminatorio As Integer
        ' The search for a zero byte starts at index 1, so a zero in the first byte does not end
        ' the text. Math.Min keeps the start index valid for an empty array.
        terminatorio = Array.IndexOf(hx, CByte(0), Math.Min(1, hx.Length))
        If terminatorio < 0 Then terminatorio = hx.Length

        MyMain = New System.Text.UTF8Encoding(False).GetString(hx, 0, terminatorio)
        Return MyMain

    End Function

    ''' <summary>
    ''' Same terminator rule as STRING_FROM_HEX: UTF-8 up to the first zero byte after index 0, or
    ''' the whole buffer if there is none.
    ''' </summary>
    Public Function STRING_FROM_BUFFER(ByVal buffer() As Byte) As String
        Dim terminatorio As Integer
        terminatorio = Array.IndexOf(buffer, CByte(0), Math.Min(1, buffer.Length))
        If terminatorio < 0 Then terminatorio = buffer.Length

        Return New System.Text.UTF8Encoding(False).GetString(buffer, 0, terminatorio)

    End Function

    ''' <summary>
    ''' Reads pairs of hex digits in either case: "0aFF" gives {10, 255}. An odd length, or any pair
    ''' that is not hex, gives an empty array.
    ''' </summary>
    Public Function HexStringToByteArray(ByVal hexString As String) As Byte()
        'converte una stringa Esa in Array di byte
        Dim LunghezzaString = hexString.Length
        If LunghezzaString Mod 2 <> 0 Then Return {}
        Try
            Dim byteArray(LunghezzaString \ 2 - 1) As Byte
            For i As Integer = 0 To byteArray.Length - 1
                byteArray(i) = Convert.ToByte(hexString.Substring(i * 2, 2), 16)
            Next
            HexStringToByteArray = byteArray
        Catch ex As Exception
            HexStringToByteArray = {}
        End Try
    End Function


    ''' <summary>
    ''' Writes bytes 1 to NByte of an array whose index 0 is unused, two uppercase hex digits per
    ''' byte; reverse writes them from NByte down to 1. Example: for bytes 0x12 and 0xAB at indices
    ''' 1 and 2 with NByte 2, the result is "12AB", or "AB12" reversed. Indices beyond the array are
    ''' skipped, and errors inside each Try leave that byte out.
    ''' </summary>
    Public Function FromOneBasedByteArrayToPureHexStringWithout0X(ByVal NByte As Integer, ByVal reverse As Boolean, ByVal OneBasedByteArray() As Byte) As String

        Dim myString As String = ""

        If NByte <= 0 Then Return myString
        Dim INDICE = 0
        If reverse Then
            For INDICE = NByte To 2 Step -1
                Try
                    ' New String("0", 2 - Len(...)) pads single-digit hex values such as "A" to
                    ' "0A".
                    If OneBasedByteArray.Length > INDICE Then myString += New String("0", 2 - Len(Hex(OneBasedByteArray(INDICE)))) + Hex(OneBasedByteArray(INDICE))
                Catch
                End Try
            Next
            ' When the loop ends, the counter holds the last index (1 when reversed, NByte
            ' otherwise), and that byte is appended here; this also covers NByte = 1, where the
            ' loop body never runs.
            Try
                If OneBasedByteArray.Length > INDICE Then myString += New String("0", 2 - Len(Hex(OneBasedByteArray(INDICE)))) + Hex(OneBasedByteArray(INDICE))
            Catch
            End Try
        Else
            For INDICE = 1 To CShort(NByte - 1)
                Try
                    If OneBasedByteArray.Length > INDICE Then myString += New String("0", 2 - Len(Hex(OneBasedByteArray(INDICE)))) + Hex(OneBasedByteArray(INDICE))
                Catch
                End Try
            Next
            Try
                If OneBasedByteArray.Length > INDICE Then myString += New String("0", 2 - Len(Hex(OneBasedByteArray(INDICE)))) + Hex(OneBasedByteArray(INDICE))
            Catch
            End Try
        End If


        Return myString

    End Function

    ''' <summary>
    ''' Strips an optional "0x" prefix in either case and writes each hex digit as 4 bits. The
    ''' groups are joined with "." and a final "b" is added, which is the form BIN_TO_ESA reads:
    ''' "0x1A" gives "0001.1010b". A character that is not hex becomes a "?" group, which BIN_TO_ESA
    ''' then rejects. Empty text and "0x" alone give "".
    ''' </summary>
    Public Function BIN_FROM_HEX(ByVal StringaEsa_in As String) As String
        Dim MyMain As String
        Dim BIN_PART As String
        Dim I As Integer
        MyMain = UCase(StringaEsa_in)
        BIN_PART = ""
        BIN_FROM_HEX = ""
        'CONTROLLO SE PRIMI 2 CH SONO 0x ed cestinali
        If InStr(MyMain, "0X") = 1 Then

            If Len(MyMain) = 2 Then Exit Function
            MyMain = Right(MyMain, Len(MyMain) - 2)


        End If
        For I = 1 To Len(MyMain)
            Select Case UCase(Mid(MyMain, I, 1))

                Case "0"
                    BIN_PART = "0000"
                Case "1"
                    BIN_PART = "0001"
                Case "2"
                    BIN_PART = "0010"
                Case "3"
                    BIN_PART = "0011"
                Case "4"
                    BIN_PART = "0100"
                Case "5"
                    BIN_PART = "0101"
                Case "6"
                    BIN_PART = "0110"
                Case "7"
                    BIN_PART = "0111"
                Case "8"
                    BIN_PART = "1000"
                Case "9"
                    BIN_PART = "1001"
                Case "A"
                    BIN_PART = "1010"
                Case "B"
                    BIN_PART = "1011"
                Case "C"
                    BIN_PART = "1100"
                Case "D"
                    BIN_PART = "1101"
                Case "E"
                    BIN_PART = "1110"
                Case "F"
                    BIN_PART = "1111"
                Case Else
                    BIN_PART = "?"

            End Select
            BIN_FROM_HEX = BIN_FROM_HEX & BIN_PART
            BIN_FROM_HEX = BIN_FROM_HEX & "."
        Next I
        ' A length over 1 means at least one digit was written; the trailing "." is replaced by
        ' "b".
        If Len(BIN_FROM_HEX) > 1 Then
            BIN_FROM_HEX = Left(BIN_FROM_HEX, Len(BIN_FROM_HEX) - 1)
            BIN_FROM_HEX = BIN_FROM_HEX & "b"
        End If
    End Function

    ''' <summary>
    ''' Cuts at the first current-culture decimal separator without rounding: "12.7" gives "12" when
    ''' that separator is ".". A separator at the very start, as in ".5", leaves the text unchanged.
    ''' </summary>
    Public Function ParteIntera(ByVal stringa As String) As String
        Dim punto As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim istanzavirgola As Integer = stringa.IndexOf(punto)
        If istanzavirgola > 0 Then Return stringa.Substring(0, istanzavirgola) Else Return stringa
    End Function

    Public Function RiduciStringaALong(ByVal stringa As String) As Long
        stringa = ParteIntera(stringa)
        Try
            ' The implicit VB conversion from String to Long does the parsing. Text it cannot read
            ' throws, and the catch returns 0.
            Return stringa
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function RiduciStringaAULong(ByVal stringa As String) As ULong
        stringa = ParteIntera(stringa)
        Try
            ' Same as RiduciStringaALong, with the target type ULong.
            Return stringa
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function DaListaAStringaAcapo(ByVal Lista As List(Of String)) As String

        ' The list is copied into an array so that Join can use it; lines are separated by CR LF
        ' with no trailing break.
        Dim array(Lista.Count - 1) As String
        Lista.CopyTo(array)
        DaListaAStringaAcapo = Join(array, vbCrLf)

    End Function

    Public Function DaListaAStringaJoinWithNothing(ByVal Lista As List(Of String)) As String

        Dim array(Lista.Count - 1) As String
        Lista.CopyTo(array)
        DaListaAStringaJoinWithNothing = Join(array, vbNullString)

    End Function

    ''' <summary>
    ''' IsNumeric uses the current culture, then Val reads the number; CInt rounds, so the equality
    ''' holds only for whole numbers: "3" gives True and "3.5" gives False. Values outside the
    ''' Integer range overflow in CInt, and the catch returns False.
    ''' </summary>
    Public Function IsInt(ByVal Value As String) As Boolean
        Try
            If IsNumeric(Value) Then
                IsInt = Val(Value) = CInt(Val(Value))
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Same test as IsInt but against the Long range.
    ''' </summary>
    Public Function IsLong(ByVal Value As String) As Boolean
        Try
            If IsNumeric(Value) Then
                IsLong = Val(Value) = CLng(Val(Value))
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The trailing space goes into the measured width. If TextRenderer reports a height of 0, the
    ''' height of "Mg" from Graphics.MeasureString is used, and the width stays as measured.
    ''' </summary>
    Public Function DimensionestringaGenerico(ByVal g As Graphics, ByVal MyString As String, MyFont As Font) As SizeF

        'misura con TextRenderer aggiungendo uno spazio finale
        Dim f As SizeF = TextRenderer.MeasureText(MyString & " ", MyFont)
        If f.Height = 0 Then f.Height = g.MeasureString("Mg", MyFont).Height
        Return f

    End Function

    ''' <summary>
    ''' Exact, case-sensitive matches only: "-1", "True", "Vero" or MyTrue. "true" gives False
    ''' unless it is passed as MyTrue.
    ''' </summary>
    Public Function ValBool(ByVal StringVar As String, Optional ByVal MyTrue As String = "True") As Boolean
        'trattamento booleani
        ValBool = StringVar = "-1" Or StringVar = "True" Or StringVar = "Vero" Or StringVar = MyTrue
    End Function

    ''' <summary>
    ''' Replaces every character outside letters, digits and "_" with "_", collapses runs of
    ''' underscores into one, and prefixes "I" when the result starts with a digit: "3 a-b" gives
    ''' "I3_a_b".
    ''' </summary>
    Public Function DesNormalizzaNomeC(Nome As String) As String

        If Nome IsNot "" Then
            Dim lecite As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_"
            Nome = MASCHERA_INPUT_STRINGA_CUSTOM(Nome, lecite, "_")
            While (Nome.Contains("__")) : Nome = Nome.Replace("__", "_") : End While
            ' Only the first character is tested, so "3x" becomes "I3x".
            If IsNumeric(Nome.Substring(0, 1)) Then Nome = "I" & Nome
            If Nome Is Nothing Then Nome = ""
            DesNormalizzaNomeC = Nome
        Else
            DesNormalizzaNomeC = Nome
        End If


    End Function

    ''' <summary>
    ''' Replaces apostrophes with "_" and keeps replacing three spaces with one until no run of
    ''' three is left. Runs of two remain: four spaces become two (one from the triple plus the
    ''' leftover).
    ''' </summary>
    Public Function DesNormalizzaGeneraleConSpazi(ByVal Descrizione As String) As String


        Descrizione = Descrizione.Replace("'", "_")
        While (Descrizione.Contains("   ")) : Descrizione = Descrizione.Replace("   ", " ") : End While

        If Descrizione Is Nothing Then Descrizione = ""
        DesNormalizzaGeneraleConSpazi = Descrizione

    End Function

    ''' <summary>
    ''' CStr uses the current culture, so the character after "1" in "1.2" or "1,2" is the culture's
    ''' decimal separator.
    ''' </summary>
    Public Function SeparatoreDecimali() As String
        Return CStr(1.2).Substring(1, 1)

    End Function

    ''' <summary>
    ''' Uppercase hex left-padded to addressSize bytes of two digits each: (255, 2) gives "00FF".
    ''' Longer values are not cut.
    ''' </summary>
    Public Function FixedSizeAddressHex(ByVal indirizzo As ULong, Optional ByVal addressSize As Integer = 4) As String
        Return Hex(indirizzo).PadLeft(addressSize * 2, "0"c)

    End Function


    ''' <summary>
    ''' Decimal values ignore format and are written in invariant "G" form; everything else goes to
    ''' VB Format. expression must not be Nothing, because GetType is called on it first.
    ''' </summary>
    Public Function VB6_Formatxx(expression As Object, format As String) As String
        If expression.[GetType]() Is GetType(Decimal) Then
            Return CDec(expression).ToString("G", CultureInfo.InvariantCulture)
        End If

        Return Strings.Format(expression, format)
    End Function

    ''' <summary>
    ''' Nothing equals "" here and gives 0. CInt uses the current culture and rounds fractional text
    ''' to the nearest even whole number ("2.5" gives 2); text it cannot convert gives 0.
    ''' </summary>
    Public Function StringToInt32(ByVal stringa As String) As Integer
        Select Case stringa
            Case ""
                StringToInt32 = 0
            Case Else
                Try
                    StringToInt32 = CInt(stringa)
                Catch ex As Exception
                    StringToInt32 = 0
                End Try
        End Select
    End Function

    Public Function DataMeseGiornoAnno() As String
        ' The month, day and year come from the local clock. In a custom pattern "-" is a literal,
        ' so the separator does not follow the culture.
        Return Now().ToString("MM-dd-yyyy")
    End Function

    Public Function OreMinuti() As String
        ' Uses a 24-hour clock without a leading zero on the hour; in .NET custom formats ":" is
        ' the culture's time separator.
        Return Now().ToString("H:mm")


    End Function

    ''' <summary>
    ''' Zero or a negative count gives "".
    ''' </summary>
    Public Function Tabbi(ByVal tabCount As Integer) As String
        Dim stringa As String = ""
        For i As Integer = 0 To tabCount - 1
            stringa &= vbTab
        Next

        Return stringa
    End Function

    ''' <summary>
    ''' Each backslash-quote pair is swapped for a placeholder so it neither toggles quote state nor
    ''' gets stripped, then restored afterwards. Example: a "b c" d gives "a", "b c" and "d". Any
    ''' text that already equals the placeholder also comes back as backslash-quote.
    ''' </summary>
    Public Function SplitStringWithDoubleQuotes(ByVal content As String) As String()
        content = content.Replace("\""", "<DOUBLE_QUOTE>")
        Dim obj As New QuoteAwareSplitter()
        Dim words() As String = obj.SplitOnUnquotedSpaces(content)

        For i As Integer = 0 To words.Length - 1
            words(i) = words(i).Replace("<DOUBLE_QUOTE>", "\""")
        Next
        Return words
    End Function

    ''' <summary>
    ''' Has no state; SplitStringWithDoubleQuotes creates a new instance for each call.
    ''' </summary>
    Private Class QuoteAwareSplitter

        ' Split the given line on the spaces outside of double quotes
        ' and remove the quotes escaping characters from each part.
        Public Function SplitOnUnquotedSpaces(ByVal line As String) As String()
            ' Use a StringBuilder for efficiency.
            Dim sb As New System.Text.StringBuilder(line)

            ' Loop over the characters, replacing spaces
            ' outside of double quotes with newlines.
            Dim inside_double_quotes As Boolean = False
            For i As Integer = 0 To sb.Length - 1
                ' Every quote toggles the state, so a doubled quote inside a quoted part toggles
                ' twice and leaves it unchanged.
                If sb(i).Equals(""""c) Then inside_double_quotes = Not inside_double_quotes
                ' Unquoted spaces become line feeds. Line feeds already in the text are therefore
                ' also split points, and RemoveEmptyEntries drops the empty pieces left by
                ' consecutive separators.
                If sb(i).Equals(" "c) AndAlso Not inside_double_quotes Then sb(i) = ControlChars.Lf
            Next i

            ' Split on the linefeeds.
            Dim strings() As String = sb.ToString.Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)

            ' Remove the quotes escaping characters.
            For i As Integer = 0 To strings.Length - 1
                strings(i) = RemoveEscapingDoubles(strings(i))
            Next i

            Return strings

        End Function

        Private Function RemoveEscapingDoubles(ByVal line As String) As String
            ' If there are no double quotes, we're finished.
            Dim pos As Integer = line.IndexOf(""""c)
            ' Parts without quotes skip the copy and come back unchanged.
            If pos = -1 Then Return line

            ' Loop over the characters.
            Dim sb As New System.Text.StringBuilder(line)
            Dim i As Integer = pos
            ' Removes single quotes and turns a doubled quote into one: "a""b" gives a"b.
            ' Interlocked.Decrement lowers i and returns the lowered value, and i + 1 is then
            ' evaluated after it, so Math.Max gives the original index. The character removed is
            ' the one at that index, and i ends one lower, so after i += 1 the scan resumes at the
            ' character that has moved into that slot.
            While i < sb.Length
                ' Process a double-quote character.
                If sb(i).Equals(""""c) Then
                    ' We have to remove one character.
                    ' See if there is a next character.
                    If i <> sb.Length - 1 Then
                        ' See if the next character is a double quote.
                        If sb(i + 1).Equals(""""c) Then
                            ' Skip the next character.
                            i += 1
                        End If
                    End If

                    ' Delete this character (or, if we saw two double
                    ' quotes in a row, this deletes the first one).
                    ' Decrement i since the Remove method deletes a
                    ' character and, therefore, all the remaining
                    ' characters advance one space.
                    sb.Remove(Math.Max(System.Threading.Interlocked.Decrement(i), i + 1), 1)
                End If
                i += 1
            End While

            ' Return the result.
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>
    ''' Keeps the characters of INPUT_STRING that occur in Local_Goodkey, comparing
    ''' case-sensitively, and writes Replacement (which may be "" or several characters) for each
    ''' other one: ("a-b", "ab", "_") gives "a_b". An empty or Nothing Local_Goodkey returns the
    ''' input unchanged.
    ''' </summary>
    Public Function MASCHERA_INPUT_STRINGA_CUSTOM(ByVal INPUT_STRING As String, ByVal Local_Goodkey As String, Optional Replacement As String = "") As String

        Dim CHARTYPE As String
        Dim ID As Integer
        Dim OutputStringBuilder As New StringBuilder("")

        If Local_Goodkey = "" Then
            MASCHERA_INPUT_STRINGA_CUSTOM = INPUT_STRING
            Exit Function
        End If

        For ID = 0 To INPUT_STRING.Length - 1
            CHARTYPE = INPUT_STRING.Substring(ID, 1)
            If Local_Goodkey.Contains(CHARTYPE) Then
                OutputStringBuilder.Append(CHARTYPE)

            Else
                OutputStringBuilder.Append(Replacement)
            End If
        Next
        MASCHERA_INPUT_STRINGA_CUSTOM = OutputStringBuilder.ToString

    End Function

    ''' <summary>
    ''' Sostituisce i caratteri di escape "\r\n", "\r", "\n" con Environment.NewLine.
    ''' Non altera la stringa se non contiene sequenze valide.
    ''' </summary>
    Public Function ReplaceNewLineEscapeWithEnvironmentNewLine(ByVal stringa As String) As String
        ' Divisione sicura con StringSplitOptions per evitare sorprese
        Dim results() As String = stringa.Split(New String() {"\r\n", "\r", "\n"}, StringSplitOptions.None)
        ' Without any separator, Split yields a single element and the text is returned as it is.
        If results.Length > 1 Then
            stringa = [String].Join(Environment.NewLine, results)
        End If

        Return stringa
    End Function

    ''' <summary>
    ''' Clamps the length instead of throwing: RightSafe("abc", 5) gives "abc". Nothing, empty text
    ''' or a length of 0 or less gives "".
    ''' </summary>
    Public Function RightSafe(str As String, length As Integer) As String
        If String.IsNullOrEmpty(str) OrElse length <= 0 Then Return String.Empty
        Return str.Substring(Math.Max(0, str.Length - length))
    End Function

    ''' <summary>
    ''' Clamps in the same way: LeftSafe("abc", 5) gives "abc".
    ''' </summary>
    Public Function LeftSafe(str As String, length As Integer) As String
        If String.IsNullOrEmpty(str) OrElse length <= 0 Then Return String.Empty
        Return str.Substring(0, Math.Min(length, str.Length))
    End Function

    ''' <summary>
    ''' Asc uses the current ANSI code page and throws on an empty string; ASCUnicode returns the
    ''' UTF-16 code unit instead.
    ''' </summary>
    Public Function ASCASCII(ByVal tmp As String) As Integer
        Return Asc(tmp)
    End Function

    Public Function ASCUnicode(ByVal tmp As String) As Integer
        Return AscW(tmp)
    End Function

    ''' <summary>
    ''' Chr maps codes through the current ANSI code page; ChrUNICODE treats the value as a UTF-16
    ''' code unit.
    ''' </summary>
    Public Function ChrASCII(ByVal tmp As Integer) As Char
        Return Chr(tmp)
    End Function

    Public Function ChrUNICODE(ByVal tmp As Integer) As Char
        Return ChrW(tmp)
    End Function


    ''' <summary>
    ''' Returns the double-quote character as a one-character string.
    ''' </summary>
    Public Function Virgolette() As String
        Return Chr(34)
    End Function


    ''' <summary>
    ''' stringa is ByRef, so the comma-to-point change is written back to the caller's variable. The
    ''' parse allows only a leading sign and a decimal point, with no spaces, exponent or group
    ''' separators: "-1,25" gives -1.25, while " 1.5" fails. When TryParse fails, datumValue is set
    ''' to 0.
    ''' </summary>
    Public Sub STRING_TO_DECIMAL(ByRef datumValue As Decimal, ByRef stringa As String)

        SostituisciStringa(stringa, ",", ".")

        Decimal.TryParse(stringa, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, datumValue)

    End Sub

End Module
