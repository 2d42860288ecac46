' Emulates C's sprintf: Sprintf walks the format string one character at a time, copies plain
' text, expands backslash escapes and hands each % specification to ParseFormatSpec for flags,
' width, precision and type. Arguments come from up to four parallel arrays read at one shared
' index: the plain array decides whether an argument exists and supplies * widths, the hex array
' feeds %d, %i, %x and %X, the ECT array feeds %f and %k, and the STR array feeds %s.
' FormatNumericArgument renders numbers; ConvertArgument and CHExInBasHEx test convertibility and
' accept 0x prefixes.
Option Strict Off
Option Explicit On

Public Class Stringclass
    'esegue l'emulazione della sprintf()

    'lpFormat e' la format string
    'le strutture array possono essere Nothing
    Function Sprintf(ByVal lpFormat As String, ByVal ArgumentsPlain() As String, Optional ByVal ArgumentsHex() As String = Nothing, Optional ByVal ArgumentsECT() As String = Nothing, Optional ByVal ArgumentsSTR() As String = Nothing) As String
        ' True between a % that opens a specification and the letter that closes it; characters
        ' seen meanwhile are not copied but re-read later from TPosFrom.
        Dim BInsideFormat As Boolean
        Dim TPosFrom As Int32
        Dim ArgIdx As Int32
        Dim TForcedArgType As Int32
        Dim BHexOutput As Boolean
        Dim TItem As String
        Dim TChar As String
        Dim TMayBePrintf As String

        Dim BForceCastArgument As Boolean
        Dim BForceWidth As Int32
        Dim BPrecisionBoost As Int32
        Dim BForceWidthRecover As Boolean
        Dim BLeftJustify As Boolean
        Dim BForceSignOutput As Boolean
        Dim BSpaceFillChar As String
        Dim BSourceAvailable As Integer

        Dim TMiscArg As Object
        Dim AHEX As Object
        Dim AECT As Object
        Dim ASTR As Object

        Dim TGeneratedString As String

        Dim BContinuePrinting As Boolean
        Dim TAvailableStringForBypass As Boolean

        ' The shared argument index starts at the lower bound of ArgumentsPlain, or -1 when it is
        ' Nothing; every argument array is read at this same index, so they must line up with
        ' ArgumentsPlain.
        If ArgumentsPlain Is Nothing Then
            BSourceAvailable = -1
        Else
            Try
                BSourceAvailable = LBound(ArgumentsPlain)
            Catch ex As Exception
                SuperDebugPrint("catch: " + ex.Message)
                BSourceAvailable = -1
            End Try
        End If

        BSpaceFillChar = ""

        TMiscArg = Nothing
        AHEX = Nothing
        AECT = Nothing
        ASTR = Nothing

        TGeneratedString = ""

        Sprintf = ""
        ' ArgIdx is also moved inside the body, to skip escape letters and doubled % and to step
        ' back after an unknown specification; Next then adds one as usual.
        For ArgIdx = 1 To Len(lpFormat)

            TItem = Mid(lpFormat, ArgIdx, 1)
            If ((TItem = "%") And Not BInsideFormat) Then
                ' A % followed by another % or standing last does not open a specification: the
                ' next character is skipped and the % falls through to be copied, so "%%" prints
                ' one % and a trailing % is kept.
                If (Mid(lpFormat, ArgIdx + 1, 1) <> "%" And ArgIdx < Len(lpFormat)) Then
                    BInsideFormat = True
                    TPosFrom = ArgIdx
                    ArgIdx = ArgIdx + 1
                    TItem = Mid(lpFormat, ArgIdx, 1)
                Else
                    ArgIdx = ArgIdx + 1
                End If
            End If
            If (BInsideFormat) Then
                ' Any of these letters, or another %, closes the specification; if the string ends
                ' first, the open specification is dropped from the output.
                If (InStr("xXfdisk%", TItem, CompareMethod.Binary) > 0) Then
                    BInsideFormat = False
                    TMayBePrintf = Mid(lpFormat, TPosFrom, ArgIdx - TPosFrom + 1)
                    If ParseFormatSpec(TMayBePrintf, TForcedArgType, BHexOutput, BForceWidth, BPrecisionBoost, BSpaceFillChar, BLeftJustify, BForceSignOutput, BForceCastArgument) Then
                        ' Width -2 is the * flag: the width comes from the next plain argument,
                        ' which consumes one index, and becomes -1, meaning no padding, when that
                        ' argument is not an integer.
                        If (BForceWidth = -2) Then
                            If ArgumentsPlain Is Nothing OrElse (BSourceAvailable > UBound(ArgumentsPlain)) Then
                                BContinuePrinting = True
                                BForceWidthRecover = True
                            Else
                                TMiscArg = ArgumentsPlain(BSourceAvailable)
                                If Not (ArgumentsHex Is Nothing) Then
                                    AHEX = ArgumentsHex(BSourceAvailable)
                                End If
                                If Not (ArgumentsECT Is Nothing) Then
                                    AECT = ArgumentsECT(BSourceAvailable)
                                End If
                                If Not (ArgumentsSTR Is Nothing) Then
                                    ASTR = ArgumentsSTR(BSourceAvailable)
                                End If
                                If (ConvertArgument(TMiscArg, VariantType.Integer)) Then
                                    BForceWidth = CInt(CHExInBasHEx(TMiscArg))
                                Else
                                    BForceWidth = -1
                                End If
                                BSourceAvailable = BSourceAvailable + 1
                                BForceWidthRecover = False
                            End If
                        End If
                        ' The value argument follows; when none is left, the specification text is
                        ' echoed unchanged through FormattedArgument.
                        If Not (ArgumentsPlain Is Nothing) Then
                            If (BSourceAvailable > UBound(ArgumentsPlain)) Then
                                BContinuePrinting = True
                                BForceWidthRecover = True
                            Else
                                TMiscArg = ArgumentsPlain(BSourceAvailable)
                                If Not (ArgumentsHex Is Nothing) Then
                                    AHEX = ArgumentsHex(BSourceAvailable)
                                End If
                                If Not (ArgumentsECT Is Nothing) Then
                                    AECT = ArgumentsECT(BSourceAvailable)
                                End If
                                If Not (ArgumentsSTR Is Nothing) Then
                                    ASTR = ArgumentsSTR(BSourceAvailable)
                                End If
                            End If
                        Else
                            BContinuePrinting = True
                            BForceWidthRecover = True
                        End If
                        ' BContinuePrinting is never cleared within a call, so once the arguments
                        ' run out every later specification is echoed as written.
                        If Not BContinuePrinting Then
                            BSourceAvailable = BSourceAvailable + 1
                            BForceWidthRecover = False
                        End If
                        If (BContinuePrinting) Then
                            GoTo FormattedArgument
                        End If
                        TGeneratedString = ""
                        ' Precision -1 means none was given; the defaults are 6 decimals for %f,
                        ' at least one digit for %d and %i, 0 for %x and %k, and no truncation for
                        ' %s.
                        If (BPrecisionBoost = -1) Then
                            Select Case TForcedArgType
                                Case 1 '%s
                                    BPrecisionBoost = -1
                                Case 3 '%f
                                    BPrecisionBoost = 6
                                Case 2 '%d, %i
                                    BPrecisionBoost = 1
                                Case Else
                                    BPrecisionBoost = 0
                            End Select
                        End If
                        Select Case TForcedArgType
                            Case 3 '%f
                                If Not (AECT Is Nothing) Then
                                    If (ConvertArgument(AECT, VariantType.Double)) Then
                                        ' ConvertArgument only reports success and discards its
                                        ' converted copy, so the conversion is repeated here; a
                                        ' failed or missing ECT value prints "0".
                                        AECT = CDbl(AECT)
                                        TGeneratedString = FormatNumericArgument(AECT, BSpaceFillChar, BForceWidth, BPrecisionBoost, BLeftJustify, BForceSignOutput, TForcedArgType, BForceCastArgument)
                                    Else
                                        TGeneratedString = "0"
                                    End If
                                Else
                                    TGeneratedString = "0"
                                End If
                            Case 1 '%s
                                ' %s truncates to the precision when one is given and pads to the
                                ' width with the fill character, which is "0" under the 0 flag;
                                ' without a STR array the plain argument is printed unformatted.
                                If Not (ASTR Is Nothing) Then
                                    TMiscArg = ASTR
                                    TGeneratedString = CStr(TMiscArg)
                                    TMiscArg = TGeneratedString
                                    If (BPrecisionBoost < Len(TGeneratedString)) And (BPrecisionBoost > -1) Then
                                        TGeneratedString = Left(TGeneratedString, BPrecisionBoost)
                                    End If
                                    If BForceWidth <= Len(TGeneratedString) Then
                                        'We're done!
                                    ElseIf BLeftJustify Then
                                        TGeneratedString = TGeneratedString & New String(CChar(BSpaceFillChar), BForceWidth - Len(TGeneratedString))
                                    Else
                                        TGeneratedString = New String(CChar(BSpaceFillChar), BForceWidth - Len(TGeneratedString)) & TGeneratedString
                                    End If
                                Else
                                    TGeneratedString = CStr(TMiscArg)
                                End If
                            Case 5 '%x, %X
                                If Not (AHEX Is Nothing) Then
                                    TMiscArg = AHEX
                                    If (ConvertArgument(TMiscArg, VariantType.Double)) Then
                                        ' CHExInBasHEx turns a 0x prefix into &h so that CDbl
                                        ' reads the text as hexadecimal.
                                        TMiscArg = CDbl(CHExInBasHEx(TMiscArg))
                                        TGeneratedString = FormatNumericArgument(CDbl(TMiscArg), BSpaceFillChar, BForceWidth, BPrecisionBoost, BLeftJustify, False, 5, BForceCastArgument)
                                    Else
                                        TGeneratedString = "0"
                                    End If
                                    ' %X uppercases and %x lowercases both the digits and any 0x
                                    ' prefix added for the # flag.
                                    If BHexOutput Then
                                        TGeneratedString = UCase(TGeneratedString)
                                    Else
                                        TGeneratedString = LCase(TGeneratedString)
                                    End If
                                Else
                                    TGeneratedString = CStr(TMiscArg)
                                End If
                            Case 2 '%d, %i
                                If Not (AHEX Is Nothing) Then
                                    TMiscArg = AHEX
                                    If (ConvertArgument(TMiscArg, VariantType.Double)) Then
                                        TMiscArg = CDbl(CHExInBasHEx(TMiscArg))
                                        TGeneratedString = FormatNumericArgument(CDbl(TMiscArg), BSpaceFillChar, BForceWidth, BPrecisionBoost, BLeftJustify, BForceSignOutput, 2, BForceCastArgument)
                                    Else
                                        TGeneratedString = "0"
                                    End If
                                Else
                                    TGeneratedString = CStr(TMiscArg)
                                End If
                            ' %k prints the ECT value as text, ignoring width and precision;
                            ' without an ECT array it prints nothing.
                            Case 100 '%k
                                If Not (AECT Is Nothing) Then
                                    TGeneratedString = CStr(AECT)
                                End If
                        End Select
                    Else
                        ' Only a closing % reaches this branch. The specification minus that % is
                        ' echoed, and ArgIdx steps back so the % is read again as input: "%5%d"
                        ' copies "%5" and then formats "%d".
                        BForceWidthRecover = True
                        ArgIdx = ArgIdx - 1
                        TMayBePrintf = Left(TMayBePrintf, Len(TMayBePrintf) - 1)
                    End If
FormattedArgument:
                    If Not (BForceWidthRecover) Then
                        Sprintf = Sprintf & TGeneratedString
                    Else
                        Sprintf = Sprintf & TMayBePrintf
                    End If
                End If
            ElseIf (TItem = "\") Then
                ' Escapes are only recognised outside a specification: \n gives CR LF, \t a tab
                ' and \\ one backslash, while \f, \r and \b consume both characters and print
                ' nothing.
                TChar = Mid(lpFormat, ArgIdx + 1, 1)
                TAvailableStringForBypass = False
                'n = newline, t = tab, r = carriage return, f = form feed 
                Select Case TChar
                    Case "n"
                        Sprintf = Sprintf & ChrW(13) & ChrW(10)
                    Case "t"
                        Sprintf = Sprintf & ChrW(9)
                    Case "f", "r", "b"
                        'Not implemented
                    Case "\"
                        Sprintf = Sprintf & "\"
                    Case Else
                        TAvailableStringForBypass = True
                End Select
                ' For any other following character, including none, the backslash is copied and
                ' the next character is processed normally; otherwise ArgIdx skips the escape
                ' letter.
                If TAvailableStringForBypass Then
                    Sprintf = Sprintf & TItem
                Else
                    ArgIdx += 1
                End If
            Else
                Sprintf = Sprintf & TItem
            End If
        Next
    End Function
    ''' <summary>
    ''' Splits a specification into flags, width, precision and type, returning False for an unknown
    ''' type letter. Flags - 0 + * # and space may come in any order before the digits, and space
    ''' has no effect. Width -2 means *, width 0 means none, precision -1 means none. Example
    ''' "%-08.3f": left-justify, fill "0", width 8, precision 3, type 3. BHexOutput is written only
    ''' for x and X.
    ''' </summary>
    Private Function ParseFormatSpec(ByRef TFormatSpec As String, ByRef TArgType As Int32, ByRef BHexOutput As Boolean, ByRef TWidth As Int32, ByRef TPrecision As Int32, ByRef TFillChar As String, ByRef BLeftJustify As Boolean, ByRef BForceSign As Boolean, ByRef BAlternateForm As Boolean) As Boolean
        Dim TFormatSprintF As String
        Dim TDefaultFill As String
        TFormatSprintF = Mid(TFormatSpec, 2)
        TDefaultFill = " "
        TFillChar = TDefaultFill
        BLeftJustify = False
        BForceSign = False
        TWidth = -1
        BAlternateForm = False
        Dim TChar As String
        Dim SpritfType As String, SprintfPrecision As Object
        Dim TIdx As Int32, TDotPos As Int32

        For TIdx = 1 To Len(TFormatSpec)
            If (InStr("0-+*#" & TDefaultFill, Mid(TFormatSprintF, TIdx, 1)) > 0) Then
                TChar = Mid(TFormatSprintF, TIdx, 1)
                Select Case TChar
                    Case "0"
                        TFillChar = "0"
                    Case "-"
                        BLeftJustify = True
                    Case "+"
                        BForceSign = True
                    Case "*"
                        TWidth = -2
                    Case "#"
                        BAlternateForm = True
                End Select
            Else
                Exit For
            End If
        Next TIdx

        ' The remainder is width.precision followed by the one-letter type, so "8.3f" splits into
        ' "8.3" and "f".
        TFormatSprintF = Mid(TFormatSprintF, TIdx)
        SpritfType = Left(TFormatSprintF, Len(TFormatSprintF) - 1)
        TFormatSprintF = Right(TFormatSprintF, 1)

        If Len(SpritfType) > 0 Then
            TDotPos = InStr(SpritfType, ".")
            If TDotPos <> 0 Then
                ' A * width is kept even when digits follow; an empty or non-integer width part
                ' gives 0, and a non-integer precision gives -1, as in "%.2f", whose width is 0.
                If TWidth <> -2 Then
                    SprintfPrecision = Left(SpritfType, TDotPos - 1)
                    If ConvertArgument(SprintfPrecision, VariantType.Integer) Then
                        TWidth = Val(SprintfPrecision)
                    Else
                        TWidth = 0
                    End If
                End If
                SprintfPrecision = Mid(SpritfType, TDotPos + 1)
                If ConvertArgument(SprintfPrecision, VariantType.Integer) Then
                    TPrecision = Val(SprintfPrecision)
                Else
                    TPrecision = -1
                End If
            Else
                If TWidth <> -2 Then
                    SprintfPrecision = SpritfType
                    If ConvertArgument(SprintfPrecision, VariantType.Integer) Then
                        TWidth = Val(SprintfPrecision)
                    Else
                        TWidth = 0
                    End If
                End If
                TPrecision = -1
            End If
        Else
            If TWidth <> -2 Then
                TWidth = 0
            End If
            TPrecision = -1
        End If

        Select Case TFormatSprintF
            Case "s"
                TArgType = 1
            Case "x"
                TArgType = 5
                BHexOutput = False
            Case "X"
                TArgType = 5
                BHexOutput = True
            Case "f"
                TArgType = 3
            Case "d", "i"
                TArgType = 2
            Case "k"
                TArgType = 100
            Case Else
                Return False 'unknow
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Renders a number for type 2 (%d, %i), type 5 (%x, %X) or anything else (%f) and pads it with
    ''' spaces to TWidth; precision is capped at 22, or at 520 for hex.
    ''' </summary>
    Private Function FormatNumericArgument(ByVal TValue As Double, ByVal TFillChar As String, ByVal TWidth As Int32, ByVal TPrecision As Int32, ByVal BLeftJustify As Boolean, ByVal BForceSign As Boolean, ByVal TArgType As Int32, ByVal BAlternateForm As Boolean) As String
        Dim TVirSign As String
        Dim TCiphers As String, TPattern As String, TBase As String
        TVirSign = ""
        If (BForceSign) Then
            TVirSign = IIf(TValue >= 0, "+", "-")
        ElseIf (TValue < 0) Then
            TVirSign = "-"
        End If
        If BAlternateForm Then
            ' The # flag turns the %f decimals into optional # digits instead of fixed zeros and
            ' enables the 0x prefix for nonzero hex values.
            TBase = "#"
        Else
            TBase = "0"
        End If
        Select Case TArgType
            Case 2, 5
                If TArgType = 5 Then
                    If TPrecision > 520 Then TPrecision = 520
                    TCiphers = Hex(TValue)
                Else
                    If TPrecision > 22 Then TPrecision = 22
                    ' Math.Round defaults to banker's rounding, so 2.5 gives "2" and 3.5 gives
                    ' "4".
                    TCiphers = CStr(Math.Round(TValue, 0))
                End If
                ' Precision is a minimum digit count: 7 with precision 3 becomes "007".
                If TPrecision > Len(TCiphers) Then TCiphers = New String("0"c, TPrecision - Len(TCiphers)) & TCiphers
                If TArgType = 5 And TValue <> 0 And BAlternateForm Then
                    TCiphers = "0x" & TCiphers
                End If
                ' Integer forms drop the computed sign, so a negative %d keeps the minus that CStr
                ' wrote and the + flag has no effect on %d or %x.
                TVirSign = ""
            Case Else
                If TPrecision > 22 Then TPrecision = 22
                ' Zero fill is built into the pattern: the integer part gets enough 0 placeholders
                ' to fill the width after the decimals, the point and the sign. Example 3.14159,
                ' width 8, precision 3: "0000" plus ".000" gives "0003.142".
                If TFillChar = "0" And TWidth > TPrecision + 1 And Not BLeftJustify Then
                    TPattern = New String("0"c, TWidth - TPrecision - 1 - Len(TVirSign))
                Else
                    TPattern = TBase
                End If
                If TPrecision > 0 Then TPattern = If(TPattern = TBase OrElse TPattern = "", "0", TPattern) & "." & New String(CChar(TBase), TPrecision)
                ' The absolute value is formatted and the sign is prefixed afterwards.
                TCiphers = Format$(Math.Abs(TValue), TPattern)
                ' Format$ writes the current culture's decimal separator, so a comma is turned
                ' back into a point.
                If InStrRev(TCiphers, ",") > 0 Then Mid$(TCiphers, InStr(TCiphers, ","), 1) = "."
        End Select
        If Right(TCiphers, 1) = "." Then TCiphers = Left(TCiphers, Len(TCiphers) - 1)
        ' Padding is always spaces, placed before the sign or, with the - flag, after the digits:
        ' 3.142 at width 8 becomes "   3.142".
        If Len(TCiphers) + Len(TVirSign) < TWidth Then
            If BLeftJustify Then
                FormatNumericArgument = TVirSign & TCiphers & Space(TWidth - Len(TCiphers) - Len(TVirSign))
            Else
                FormatNumericArgument = Space(TWidth - Len(TCiphers) - Len(TVirSign)) & TVirSign & TCiphers
            End If
        Else
            FormatNumericArgument = TVirSign & TCiphers
        End If
    End Function
    ''' <summary>
    ''' Rewrites a string that starts with 0x or 0X into the &amp;h form that VB conversions accept,
    ''' so "0x1f" becomes "&amp;h1F"; other values come back as their string form.
    ''' </summary>
    Function CHExInBasHEx(ByVal vargument As Object) As String
        Dim TPossibleHEx As String = vargument
        If VarType(vargument) = VariantType.String Then
            TPossibleHEx = vargument
            If (UCase(TPossibleHEx).StartsWith("0X")) Then
                TPossibleHEx = UCase(TPossibleHEx).Replace("0X", "&h")
            End If
        End If
        CHExInBasHEx = TPossibleHEx
    End Function

    'verifica se l'argomento e' convertibile nel tipo richiesto (il punto decimale viene sostituito dalla virgola)
    Function ConvertArgument(ByVal vArgument As Object, ByVal ArgType As Int32) As Boolean
        ' Attempts the conversion under On Error Resume Next and returns whether no error was
        ' raised. The converted value lands in the ByVal copy and is discarded, so callers convert
        ' again; unsupported ArgType values return False.
        On Error Resume Next

        ' For text aimed at a non-string type, the first "." becomes "," before converting and a
        ' lone "#" is refused; how the comma is then read depends on the current culture.
        If ArgType <> VariantType.String And VarType(vArgument) = VariantType.String Then
            If (InStrRev(vArgument, ".") > 0) Then
                Dim TTxt As String
                TTxt = vArgument
                Mid$(TTxt, InStr(TTxt, "."), 1) = ","
                vArgument = TTxt
            End If
            If CStr(vArgument) = "#" Then
                Return False
            End If
        End If
        Select Case ArgType
            Case VariantType.Integer
                vArgument = CInt(CHExInBasHEx(vArgument))
            Case VariantType.Byte
                vArgument = CByte(CHExInBasHEx(vArgument))
            Case VariantType.String
                vArgument = CStr(vArgument)
            Case VariantType.Boolean
                vArgument = CBool(vArgument)
            Case VariantType.Single
                vArgument = CSng(CHExInBasHEx(vArgument))
            Case VariantType.Double
                vArgument = CDbl(CHExInBasHEx(vArgument))
            Case VariantType.Decimal
                vArgument = CDec(CHExInBasHEx(vArgument))
            Case VariantType.Short
                vArgument = CShort(CHExInBasHEx(vArgument))
            Case VariantType.Long
                vArgument = CDec(CHExInBasHEx(vArgument))
            Case Else
                ConvertArgument = False
                Exit Function
        End Select
        ConvertArgument = (Err.Number = 0)
        On Error GoTo 0
    End Function
#Region "Debug"
    ''' <summary>
    ''' Both overloads have empty bodies, so the message from the Catch in Sprintf goes nowhere.
    ''' </summary>
    Public Sub SuperDebugPrint(ByVal message As String)
    End Sub
    Public Sub SuperDebugPrint(ByVal format As String, ByVal ParamArray message() As Object)
    End Sub
#End Region
End Class
