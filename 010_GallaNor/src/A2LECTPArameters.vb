' Parses one IF_DATA text block into a set of section objects and exposes them through properties
' with public getters and Friend setters. The entry method flattens whitespace, splits the text
' into tokens, reads an integer version from token 1 and, for version 1, hands the token array to
' a loop that reads a fixed header and then sends each keyword to its section reader. All readers
' share one cursor passed ByRef and move it past the tokens their section reads. A reader that
' meets malformed input clears its section's Exists flag and the shared Valid flag, and the loop
' stops on the cleared flag. Quoted string values pass through three helpers in a fixed order so
' that escaped quotes survive unquoting.
Imports LandaVik
Public Class A2LECTPArameters
    '################ METHODS ################

#Region "FUNCTIONS"
    ''' <summary>
    ''' Every section object is created up front, so the readers can assign members without null
    ''' checks and each property always returns an object. The version and variable type start at 0
    ''' and the id at an empty string until a parse fills them.
    ''' </summary>
    Sub New()
        Exists = False
        Valid = False
        A2LECTPArameters_Version = 0
        VARIABLE_TYPE = 0
        ECT_ID = ""
        STRUCTUREVAR = New STRUCTURE_CLASS()
        FORMATVAR = New FORMAT_CLASS()
        DISPLAY_IDENTIFIER = New DISPLAY_IDENTIFIER_CLASS()
        DESCRIPTION = New DESCRIPTION_CLASS()
        REPRESENTATION = New CHANNEL_REPRESENTATION_CLASS()
        EXPORT = New EXPORT_CLASS()
        NOTES = New NOTES_CLASS()
        UNIT = New UNIT_CLASS()
        TUNING = New TUNING_CLASS()
        DISPLAY = New DISPLAY_CLASS()
        ASAP = New ASAP_CLASS()
        CALIBRATION_CHECKSUM = New CHECKSUM_CLASS()
        ARRAY = New ARRAY_CLASS()
        ARRAY_EXTRA_PARAMETERS = New ARRAY_EXTRA_PARAMETERS_CLASS()
        LOGGER = New LOGGER_CLASS()
        SCALINGS = New SCALINGS_CLASS()
        FORMULAS = New FORMULAS_CLASS()
        GROUP_VISIBILITY = New GROUP_VISIBILITY_CLASS()
    End Sub
    Sub Get_Values_From_IF_DATA_TELLARO_Content(ByVal content As String)
        ' Exists is set before any check, so it only records that a parse was attempted; Valid
        ' carries the outcome. Nothing here recreates the section objects, so a second call on the
        ' same instance keeps earlier section values unless the new content overwrites them.
        Me.Exists = True
        content = content.Replace(vbTab, " ")
        ' vbNewLine is replaced before the lone CR and LF, so a CR LF pair becomes one space
        ' rather than two.
        content = content.Replace(vbNewLine, " ")
        content = content.Replace(ControlChars.Cr, " ")
        content = content.Replace(ControlChars.Lf, " ")
        'https://www.dotnetperls.com/split-parse-string
        Dim parse() As String
        parse = StringModule.SplitStringWithDoubleQuotes(content)  'spaces and " included correctly!?
        ' With fewer than two tokens there is no version token, so the content is marked invalid
        ' and nothing else is read.
        If (parse.Length > 1) Then
            ' Token 0 is never inspected. TryParse both fills the version and sets Valid, so a
            ' fresh call overwrites the Valid result of an earlier failed call on this instance.
            Me.Valid = Integer.TryParse(parse(1), Me.A2LECTPArameters_Version)
            If Me.Valid = True Then
                ' Only version 1 has a reader. Any other integer version leaves Valid True and
                ' reads no sections.
                Select Case Me.A2LECTPArameters_Version
                    Case 1
                        Get_Values_From_Content_Version_1(parse)
                End Select
            Else
                'altrimenti campi sputazzati invalidi!!!!
            End If
        Else
            Me.Valid = False
        End If
    End Sub
    ''' <summary>
    ''' Drives the version-1 layout: the header at tokens 2 and 3, then keyword sections in any
    ''' order until the tokens run out or a reader clears Valid. The readers' Boolean return values
    ''' are ignored; the loop relies only on Me.Valid.
    ''' </summary>
    Private Sub Get_Values_From_Content_Version_1(ByVal parse() As String)
        Dim j As Integer
        ' j starts on the version token; Get_Header moves it to the ECT_ID token at index 3.
        j = 1
        If (Get_Header(parse, j)) Then
            ' Trace with six tokens t0, 1, MEASUREMENT_VALUE, the quoted id, ECT_UNIT, the quoted
            ' unit: the header leaves j=3, 3 < 5 so j becomes 4 and ECT_UNIT is read,
            ' Get_Unit_Field leaves j=5, and 5 < 5 ends the loop with Valid True. With only four
            ' tokens the loop never runs and the record is still valid. A keyword in the last
            ' position is read, but its reader fails the bound test and clears Valid.
            Do While ((Me.Valid = True) AndAlso (j < parse.Length - 1))
                j += 1
                ' Each reader is entered with j on its keyword and leaves j on the last token it
                ' consumed, so the next increment lands on the following keyword.
                Select Case parse(j)
                    Case "ECT_STRUCTURE"
                        Get_Structure(parse, j)
                    Case "ECT_FORMAT"
                        Get_Format(parse, j)
                    Case "ECT_DISPLAY_IDENTIFIER"
                        Get_Display_Identifier_Field(parse, j)
                    Case "ECT_DESCRIPTION"
                        Get_Description_Field(parse, j)
                    Case "ECT_SCALING"
                        Get_Scaling(parse, j)
                    Case "ECT_FORMULA"
                        Get_Formula(parse, j)
                    Case "ECT_NOTES"
                        Get_Notes_Field(parse, j)
                    Case "ECT_UNIT"
                        Get_Unit_Field(parse, j)
                    Case "ECT_TUNING"
                        Get_Tuning_Field(parse, j)
                    Case "ECT_DISPLAY"
                        Get_Display_Field(parse, j)
                    Case "ECT_ASAP"
                        Get_Asap_Field(parse, j)
                    Case "ECT_CALIBRATION_CHECKSUM"
                        Get_Calibration_Checksum_Field(parse, j)
                    Case "ECT_ARRAY"
                        Get_Array_Field(parse, j)
                    Case "ECT_ARRAY_EXTRA_PARAMETERS"
                        Get_Array_Extra_Parameters_Field(parse, j)
                    Case "ECT_LOGGER"
                        Get_Logger_Field(parse, j)
                    Case "ECT_REPRESENTATION"
                        Get_Representation_Field(parse, j)
                    Case "ECT_EXPORT"
                        Get_Export_Field(parse, j)
                    Case "ECT_GROUP_VISIBILITY"
                        Get_Group_Visibility_Field(parse, j)
                    Case Else
                        ' Any unknown token here ends parsing for the whole record. This includes
                        ' a value token reached because an earlier section held more values than
                        ' its reader consumed.
                        Me.Valid = False
                End Select
            Loop
        End If
    End Sub

#Region "ECAT tool reserved"
    ''' <summary>
    ''' Reads one integer token. CBool turns 0 into False and any other integer into True. Unlike
    ''' the other readers, retBool starts False and becomes True only after a successful parse.
    ''' </summary>
    Private Function Get_Group_Visibility_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = False
        If (j + 1 < parse.Length) Then
            Dim visibilityLocal As Integer = 0
            GROUP_VISIBILITY.Exists = True
            ' j advances even when the parse then fails, but Valid is cleared, so the loop stops
            ' anyway.
            j += 1
            If Integer.TryParse(parse(j), visibilityLocal) = True Then
                ' HIDDEN = 0, VISIBLE = 1
                GROUP_VISIBILITY.Visible = CBool(visibilityLocal)
                retBool = True
            Else
                '/get invalid!!!!
                GROUP_VISIBILITY.Exists = False
                Me.Valid = False
            End If
        Else
            '/get invalid!!!!
            GROUP_VISIBILITY.Exists = False
            Me.Valid = False
        End If
        Return retBool
    End Function
    ''' <summary>
    ''' Reads three string tokens into the variable and two axis formats. The bound test is written
    ''' as the failing case: with the keyword at j=4, 4+3 must be below Length, so at least 8 tokens
    ''' are needed. On failure j is not moved.
    ''' </summary>
    Private Function Get_Format(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If j + 3 >= parse.Length Then
            '/get invalid!!!!
            FORMATVAR.Exists = False
            Me.Valid = False
            retBool = False
        Else
            j += 1
            ' Each string goes through the same chain: escaped quotes become a placeholder,
            ' enclosing quotes are removed, then the placeholder becomes a plain quote.
            FORMATVAR.Var_format = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            FORMATVAR.Axis1_format = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            FORMATVAR.Axis2_format = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            '/get valid!!!
            FORMATVAR.Exists = True
        End If
        Return retBool
    End Function

    ''' <summary>
    ''' Reads four tokens: two flags and two byte counts. A flag is set True only when its token is
    ''' exactly "1". Any other token leaves the flag as it was, so this reader never clears a flag.
    ''' </summary>
    Private Function Get_Structure(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If j + 4 >= parse.Length Then
            '/get invalid!!!!
            STRUCTUREVAR.Exists = False
            Me.Valid = False
            retBool = False
        Else
            j += 1
            If parse(j) = "1" Then
                STRUCTUREVAR.IsArray = True
            End If
            j += 1
            If parse(j) = "1" Then
                STRUCTUREVAR.UseMaxSize = True
            End If
            j += 1
            ' The TryParse result is not checked, so a non-numeric count is stored as 0 and
            ' neither Exists nor Valid is cleared.
            Integer.TryParse(parse(j), STRUCTUREVAR.NByteSinglevalue)
            j += 1
            Integer.TryParse(parse(j), STRUCTUREVAR.NByte)
            '/get valid!!!
            STRUCTUREVAR.Exists = True
        End If
        Return retBool
    End Function
    Private Function Get_Header(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        ' The header needs the variable type at j+1 and the id at j+2. With j=1 on entry, the
        ' array must hold at least 4 tokens.
        If j + 2 >= parse.Length Then
            Me.Valid = False
            retBool = False
        Else
            j += 1
            ' An unknown variable type stops before the id is read. ECT_ID then keeps its previous
            ' value and j stays on the type token.
            If (Get_Variable_Type_Field(parse, j) = False) Then
                Me.Valid = False
                retBool = False
            Else
                j += 1
                Me.ECT_ID = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            End If
        End If
        Return retBool
    End Function
#End Region
    ''' <summary>
    ''' Reads two integer flags, export and open, each through CBool, so 0 is False and any other
    ''' integer True. A bad first token does not stop the second from being read, which keeps j on
    ''' the section's last token. Exists stays False once cleared, even if the second token is good.
    ''' </summary>
    Private Function Get_Export_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 2 < parse.Length) Then
            Dim exportLocal As Integer = 0
            EXPORT.Exists = True
            j += 1
            If Integer.TryParse(parse(j), exportLocal) = True Then
                EXPORT.ExportA2l = CBool(exportLocal)
            Else
                '/get invalid!!!!
                EXPORT.Exists = False
                Me.Valid = False
                retBool = False
            End If
            j += 1
            If Integer.TryParse(parse(j), exportLocal) = True Then
                EXPORT.Open = CBool(exportLocal)
            Else
                '/get invalid!!!!
                EXPORT.Exists = False
                Me.Valid = False
                retBool = False
            End If
        Else
            '/get invalid!!!!
            EXPORT.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    Private Function Get_Representation_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        ' Exactly one token must follow the keyword. It must match one of the six names below,
        ' otherwise the section and the record become invalid after j has already advanced.
        If (j + 1 < parse.Length) Then
            REPRESENTATION.Exists = True
            j += 1
            Select Case parse(j)
                Case "UNSIGNED_INT_TO_DECIMAL"
                    REPRESENTATION.RepresentationType = A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.UNSIGNED_INT_TO_DECIMAL
                Case "SIGNED_INT_TO_DECIMAL"
                    REPRESENTATION.RepresentationType = A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.SIGNED_INT_TO_DECIMAL
                Case "TEXT"
                    REPRESENTATION.RepresentationType = A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.TEXT
                Case "HEXADECIMAL_WITHOUT_BYTE_ORDER"
                    REPRESENTATION.RepresentationType = A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.HEXADECIMAL_WITHOUT_BYTE_ORDER
                Case "HEXADECIMAL_WITH_BYTE_ORDER"
                    REPRESENTATION.RepresentationType = A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.HEXADECIMAL_WITH_BYTE_ORDER
                Case "BINARY"
                    REPRESENTATION.RepresentationType = A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.BINARY
                Case Else
                    REPRESENTATION.Exists = False
                    Me.Valid = False
                    retBool = False
            End Select
        Else
            '/get invalid!!!!
            REPRESENTATION.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    ''' <summary>
    ''' Reads three integers through one reused local: the enable flag, the byte count for a single
    ''' value, and the period. Each failure clears Exists and Valid but reading continues, so j
    ''' always ends three tokens past the keyword.
    ''' </summary>
    Private Function Get_Logger_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 3 < parse.Length) Then
            Dim loggerEnableLocal As Integer = 0
            LOGGER.Exists = True
            j += 1
            If Integer.TryParse(parse(j), loggerEnableLocal) = True Then
                LOGGER.Enabled = CBool(loggerEnableLocal)
            Else
                '/get invalid!!!!
                LOGGER.Exists = False
                Me.Valid = False
                retBool = False
            End If
            j += 1
            If Integer.TryParse(parse(j), loggerEnableLocal) = True Then
                ' Only 1 and 2 are accepted as byte counts. For example, 4 parses as an integer
                ' but still invalidates the logger section.
                If loggerEnableLocal = 1 Or loggerEnableLocal = 2 Then
                    LOGGER.LoggerNByteSingleValue = loggerEnableLocal
                Else
                    '/get invalid!!!!
                    LOGGER.Exists = False
                    Me.Valid = False
                    retBool = False
                End If
            Else
                '/get invalid!!!!
                LOGGER.Exists = False
                Me.Valid = False
                retBool = False
            End If
            j += 1
            If Integer.TryParse(parse(j), loggerEnableLocal) = True Then
                ' The period is stored exactly as parsed; no range is applied.
                LOGGER.LoggerPeriod = loggerEnableLocal
            Else
                '/get invalid!!!!
                LOGGER.Exists = False
                Me.Valid = False
                retBool = False
            End If
        Else
            '/get invalid!!!!
            LOGGER.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function

    '####
    '/begin ECT_ARRAY_EXTRA_PARAMETERS
    ' {axis1Unit & axis1Min & axis1Max & axis2Unit & axis2Min & axis2Max}
    Private Function Get_Array_Extra_Parameters_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 6 < parse.Length) Then
            ARRAY_EXTRA_PARAMETERS.Exists = True
            j += 1
            ARRAY_EXTRA_PARAMETERS.Axis1Unit = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            Dim valueError As Boolean = False
            ARRAY_EXTRA_PARAMETERS.Axis1Min = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(parse(j), valueError)
            j += 1
            valueError = False
            ARRAY_EXTRA_PARAMETERS.Axis1Max = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(parse(j), valueError)
            j += 1
            ARRAY_EXTRA_PARAMETERS.Axis2Unit = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            valueError = False
            ARRAY_EXTRA_PARAMETERS.Axis2Min = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(parse(j), valueError)
            j += 1
            valueError = False
            ARRAY_EXTRA_PARAMETERS.Axis2Max = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(parse(j), valueError)
            '/get valid-------------x var, no bitwise enum constant!!!
        Else
            '/get invalid!!!!
            ARRAY_EXTRA_PARAMETERS.Exists = False  '**************************************
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    '####
    '/begin ECT_ARRAY
    Private Function Get_Array_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        ' With the keyword at k, k+9 must be below Length, meaning nine value tokens must follow.
        If (j + 9 < parse.Length) Then
            ARRAY.Exists = True
            j += 1
            If parse(j) = "EQUISPACED_ARRAY" Then
                ARRAY.ArrayType = ARRAY_TYPE_ENUM.EQUISPACED_ARRAY
            ElseIf parse(j) = "STANDARD_ARRAY" Then
                ARRAY.ArrayType = ARRAY_TYPE_ENUM.STANDARD_ARRAY
            Else
                '/get invalid!!!!
                ARRAY.Exists = False
                Me.Valid = False
                retBool = False
            End If
            j += 1
            If parse(j) = "LINEAR" Then
                ARRAY.ArrayAxisActiveBpCalculationMode = ARRAY_AXIS_BP_CALCULATION_MODE_ENUM.LINEAR
            ElseIf parse(j) = "THRESHOLD" Then
                ARRAY.ArrayAxisActiveBpCalculationMode = ARRAY_AXIS_BP_CALCULATION_MODE_ENUM.THRESHOLD
            Else
                '/get invalid!!!!
                ARRAY.Exists = False
                Me.Valid = False
                retBool = False
            End If
            j += 1
            ARRAY.ValueReferenceMeasurement = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            ARRAY.ValueLabel = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            ARRAY.Axis1ReferenceMeasurement = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            ARRAY.Axis1Label = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            ARRAY.Axis2ReferenceMeasurement = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            ARRAY.Axis2Label = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            ARRAY.IncrementID = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            '/get valid!!!
        Else
            '/get invalid!!!!
            ARRAY.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    ''' <summary>
    ''' Maps one keyword to an integer code: the CCITT name gives 2, the M1 name gives 1 and the
    ''' standard name gives 0. Any other text invalidates the section after j has advanced.
    ''' </summary>
    Private Function Get_Calibration_Checksum_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 1 < parse.Length) Then
            j += 1
            CALIBRATION_CHECKSUM.Exists = True
            Select Case parse(j)
                Case "CHECKSUM_16_CCITT_1021"
                    CALIBRATION_CHECKSUM.ChecksumType = 2 'CRC_ENUM.CHKSUM_CCITT
                Case "CHECKSUM_16_M1"
                    CALIBRATION_CHECKSUM.ChecksumType = 1 'CRC_ENUM.CHKSUM_M1
                Case "CHECKSUM_ELVENO_STANDARD"
                    CALIBRATION_CHECKSUM.ChecksumType = 0 'CRC_ENUM.CHKSUM_ELVENO_STANDARD
                Case Else
                    '/get invalid!!!!
                    CALIBRATION_CHECKSUM.Exists = False
                    Me.Valid = False
                    retBool = False
            End Select
        Else
            '/get invalid!!!!
            CALIBRATION_CHECKSUM.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    ''' <summary>
    ''' Reads an address-kind keyword and then a name. The name is read even when the kind is
    ''' unknown, so j still ends past both tokens.
    ''' </summary>
    Private Function Get_Asap_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 2 < parse.Length) Then
            ASAP.Exists = True
            j += 1
            Select Case parse(j)
                Case "VARIABLE_ADDRESS"
                    ASAP.Asap3address = ASAP3_ADDRESS_ENUM.VARIABLE_ADDRESS
                Case "DESCRIPTOR_ADDRESS"
                    ASAP.Asap3address = ASAP3_ADDRESS_ENUM.DESCRIPTOR_ADDRESS
                Case Else
                    '/get invalid!!!!
                    ASAP.Exists = False
                    Me.Valid = False
                    retBool = False
            End Select
            j += 1
            ASAP.Asapname = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
        Else
            '/get invalid!!!
            ASAP.Exists = False  '**************************************
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    ''' <summary>
    ''' Reads minimum and maximum through the tolerant numeric helper. The two values are stored
    ''' independently and are not compared.
    ''' </summary>
    Private Function Get_Display_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 2 < parse.Length) Then
            DISPLAY.Exists = True
            j += 1
            Dim valueError As Boolean = False
            DISPLAY.Minimum = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(parse(j), valueError)
            j += 1
            valueError = False
            DISPLAY.Maximum = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(parse(j), valueError)
            '/get valid!!!
        Else
            '/get invalid!!!!
            DISPLAY.Exists = False  '**************************************
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    ''' <summary>
    ''' Reads the correction-type keyword, a default value through the tolerant numeric helper, and
    ''' an integer write-if-disabled flag converted with CBool. A bad keyword clears Valid but the
    ''' other two tokens are still read.
    ''' </summary>
    Private Function Get_Tuning_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 3 < parse.Length) Then
            Dim tuningLocal As Integer = 0
            TUNING.Exists = True
            j += 1
            Select Case parse(j)
                Case "DISABLED"
                    TUNING.CorrectionType = CORRECTION_TYPE_ENUM.DISABLED
                Case "SIGNED_SUM"
                    TUNING.CorrectionType = CORRECTION_TYPE_ENUM.SIGNED_SUM
                Case "SIGNED_PERCENTAGE_SUM"
                    TUNING.CorrectionType = CORRECTION_TYPE_ENUM.SIGNED_PERCENTAGE_SUM
                Case "ASSIGNMENT"
                    TUNING.CorrectionType = CORRECTION_TYPE_ENUM.ASSIGNMENT
                Case Else
                    '/get invalid!!!!
                    TUNING.Exists = False
                    Me.Valid = False
                    retBool = False
            End Select
            j += 1
            Dim valueError As Boolean = False
            TUNING.DefaultValue = LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(parse(j), valueError)
            j += 1
            If Integer.TryParse(parse(j), tuningLocal) = True Then
                TUNING.WriteIfDisabledFlag = CBool(tuningLocal)
            Else
                '/get invalid!!!!
                TUNING.Exists = False
                Me.Valid = False
                retBool = False
            End If
        Else
            '/get invalid!!!!
            TUNING.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function

    ''' <summary>
    ''' Unlike most string fields, the unit also passes through
    ''' StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine. This step runs after the enclosing
    ''' quotes are removed and before the placeholders become quotes.
    ''' </summary>
    Private Function Get_Unit_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 1 < parse.Length) Then
            UNIT.Exists = True
            j += 1
            UNIT.Unit = PlaceholderToDoubleQuote(StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))) '/udpate eca ini file GUI !!!!!!!!!!!
            '/get valid!!!
        Else
            '/get invalid!!!!
            UNIT.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function

    Private Function Get_Notes_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        ' Truncated is cleared on every entry, even when the section then fails the bound test.
        NOTES.Truncated = False
        If (j + 1 < parse.Length) Then
            NOTES.Exists = True
            j += 1
            NOTES.Notes = PlaceholderToDoubleQuote(StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))) '/udpate eca ini file GUI !!!!!!!!!!!
            ' Notes are capped at 256 characters after unescaping. For example, a 300-character
            ' note keeps characters 0 to 255 and sets Truncated; a note of exactly 256 characters
            ' is kept whole.
            If NOTES.Notes.Length > 256 Then
                NOTES.Truncated = True
                NOTES.Notes = NOTES.Notes.Substring(0, 256)
            End If
            '/get valid!!!
        Else
            '/get invalid!!!!
            NOTES.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    '##
    '/begin ECT_DISPLAY_IDENTIFIER "I (ampere)" "Channel1"
    Private Function Get_Display_Identifier_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 2 < parse.Length) Then
            DISPLAY_IDENTIFIER.Exists = True
            j += 1
            DISPLAY_IDENTIFIER(0) = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            DISPLAY_IDENTIFIER(1) = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            '/get valid!!!
        Else
            '/get invalid!!!!
            DISPLAY_IDENTIFIER.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    '##
    '/begin ECT_DESCRIPTION "Battery_Current" "lower: [0-10A], upper: [500-1000A]"
    ' CORRETTO!!!!!!!!!!
    Private Function Get_Description_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 2 < parse.Length) Then
            DESCRIPTION.Exists = True
            j += 1
            DESCRIPTION(0) = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            DESCRIPTION(1) = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            '/get valid!!!
        Else
            '/get invalid!!!!
            DESCRIPTION.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    '##
    '/begin ECT_FORMULA "I_Over_Temp_FF_Capability_Char.Maxcap" "{Vemu_ADC_Input_Var} × {20000} : Volts  " 
    ' CORRETTO!!!!!!!!!!
    Private Function Get_Formula(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 3 < parse.Length) Then
            FORMULAS.Exists = True
            j += 1
            FORMULAS.Var_formulaid = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            FORMULAS.Brk1_formulaid = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            FORMULAS.Brk2_formulaid = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            '/get  valid!!!
        Else
            '/get invalid!!!!
            FORMULAS.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function
    '##
    '/begin ECT_SCALING "Constant_Percentage_ADC_SX_Level" "UINT8_Conversion_Scaling_ECA_Int" "Constant_Number_Signed_EDC_Scaling" 
    Private Function Get_Scaling(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        If (j + 3 < parse.Length) Then
            SCALINGS.Exists = True
            j += 1
            SCALINGS.Var_scalingid = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            SCALINGS.Brk1_scalingid = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            j += 1
            SCALINGS.Brk2_scalingid = PlaceholderToDoubleQuote(RemoveEnclosingDoubleQuotes(EscapedDoubleQuoteToPlaceholder(parse(j))))
            '/get VALID!!!!!
        Else
            '/get invalid!!!!
            SCALINGS.Exists = False
            Me.Valid = False
            retBool = False
        End If
        Return retBool
    End Function


#Region "UTILITIES"
    ''' <summary>
    ''' Called with j already on the type token and never moves j. It writes the backing field
    ''' directly rather than through the property. An unknown keyword clears Valid and leaves the
    ''' previous type code in place.
    ''' </summary>
    Private Function Get_Variable_Type_Field(ByVal parse() As String, ByRef j As Integer) As Boolean
        Dim retBool As Boolean = True
        Select Case parse(j)
            Case "MEASUREMENT_VALUE"
                VARIABLE_TYPEVar = 0 '/0x0000, //IF_DATA_ELVENO_MEASUREMENT_VALUE,
            Case "MEASUREMENT_ASCII"
                VARIABLE_TYPEVar = 1 '/0x0001, //IF_DATA_ELVENO_MEASUREMENT_ASCII,
            Case "MEASUREMENT_TUNER"
                VARIABLE_TYPEVar = 2 '/0x0002, //IF_DATA_ELVENO_MEASUREMENT_TUNER,
            Case "CHARACTERISTIC_VALUE"
                VARIABLE_TYPEVar = 10 '/0x000A, //IF_DATA_ELVENO_CHARACTERISTIC_VALUE,
            Case "CHARACTERISTIC_ASCII"
                VARIABLE_TYPEVar = 11 '/0x000B, //IF_DATA_ELVENO_CHARACTERISTIC_ASCII,
            Case "CHARACTERISTIC_CALIBRATION_NAME"
                VARIABLE_TYPEVar = 12 '/0x000C, //IF_DATA_ELVENO_CHARACTERISTIC_CALIBRATION_NAME,
            Case "CHARACTERISTIC_CALIBRATION_CHECKSUM"
                VARIABLE_TYPEVar = 13 '/0x000D, //IF_DATA_ELVENO_CHARACTERISTIC_CALIBRATION_CHECKSUM,
            Case "CHARACTERISTIC_ARRAY"
                VARIABLE_TYPEVar = 14 '/0x000E, //IF_DATA_ELVENO_CHARACTERISTIC_ARRAY,
            Case "GROUP"
                VARIABLE_TYPEVar = 100 '/0x064, //IF_DATA_ELVENO_GROUP,
            Case Else
                Me.Valid = False
                retBool = False
        End Select
        Return retBool
    End Function
    ''' <summary>
    ''' Strips one leading and one trailing character only when both equal the string returned by
    ''' StringModule.Virgolette. For example, a five-character token with matching ends keeps its
    ''' middle three characters via Substring(1, 3). A token matching at only one end is returned
    ''' unchanged, and a single character equal to that string becomes empty.
    ''' </summary>
    Private Function RemoveEnclosingDoubleQuotes(ByVal a As String) As String
        Dim retStr As String
        If (String.IsNullOrEmpty(a) Or (a.Length < 2)) Then
            If a = StringModule.Virgolette() Then
                retStr = ""
            Else
                retStr = a
            End If
        Else
            If CStr(a.First()) = StringModule.Virgolette() AndAlso CStr(a.Last()) = StringModule.Virgolette() Then
                If (a.Length = 2) Then
                    retStr = ""
                Else
                    retStr = a.Substring(1, a.Length - 2)
                End If
            Else
                retStr = a
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Turns each backslash-quote pair into the &lt;DOUBLE_QUOTE&gt; marker before unquoting, so an
    ''' escaped quote at the end of a token is not taken as the closing quote. For example, a token
    ''' made of a quote, abc, a backslash and a quote ends in the marker, is left unstripped, and
    ''' finally reads as abc wrapped in quotes rather than abc followed by a backslash. Nothing is
    ''' returned as Nothing.
    ''' </summary>
    Private Function EscapedDoubleQuoteToPlaceholder(ByVal a As String) As String
        Dim retStr As String
        If (a Is Nothing) Then
            retStr = a
        Else
            If a.Contains("\""") Then
                retStr = a.Replace("\""", "<DOUBLE_QUOTE>")
            Else
                retStr = a
            End If
        End If
        Return retStr
    End Function
    ''' <summary>
    ''' Turns every &lt;DOUBLE_QUOTE&gt; marker into a bare quote, so the backslash of the original
    ''' escape is dropped. A literal &lt;DOUBLE_QUOTE&gt; already present in the input text is
    ''' converted too.
    ''' </summary>
    Private Function PlaceholderToDoubleQuote(ByVal a As String) As String
        Dim retStr As String
        If (a Is Nothing) Then
            retStr = a
        Else
            If a.Contains("<DOUBLE_QUOTE>") Then
                retStr = a.Replace("<DOUBLE_QUOTE>", """")
            Else
                retStr = a
            End If
        End If
        Return retStr
    End Function
#End Region

#End Region

#Region "VARIABLES"
    '################ VARIABLES ################
    Private ExistsVar As Boolean
    ''' <summary>
    ''' Shared failure flag: any reader clears it on bad input, and the version-1 loop checks it
    ''' before each keyword.
    ''' </summary>
    Private ValidVar As Boolean
    Private A2LECTPArameters_VersionVar As Integer
    ''' <summary>
    ''' Holds the code chosen by Get_Variable_Type_Field, from 0 for MEASUREMENT_VALUE up to 100 for
    ''' GROUP.
    ''' </summary>
    Private VARIABLE_TYPEVar As Integer
    Private NOTESVar As NOTES_CLASS
    Private TUNINGVar As TUNING_CLASS
    Private CALIBRATION_CHECKSUMVar As CHECKSUM_CLASS
    Private ARRAYVar As ARRAY_CLASS
    Private LOGGERVar As LOGGER_CLASS
#End Region
#Region "PROPERTIES"
    '################ PROPERTIES ################
    Public Property Exists As Boolean
        Get
            ' Each property in this class pairs a public getter with a Friend setter, so only code
            ' in the same assembly, such as the constructor here, can replace a value.
            Return ExistsVar
        End Get
        Friend Set(ByVal value As Boolean)
            ExistsVar = value
        End Set
    End Property
    Public Property Valid As Boolean
        Get
            Return ValidVar
        End Get
        Friend Set(ByVal value As Boolean)
            ValidVar = value
        End Set
    End Property
    Public Property A2LECTPArameters_Version As Integer
        Get
            Return A2LECTPArameters_VersionVar
        End Get
        Friend Set(ByVal value As Integer)
            A2LECTPArameters_VersionVar = value
        End Set
    End Property
    Public Property VARIABLE_TYPE As Integer
        Get
            Return VARIABLE_TYPEVar
        End Get
        Friend Set(ByVal value As Integer)
            VARIABLE_TYPEVar = value
        End Set
    End Property

    Public Property NOTES As NOTES_CLASS
        Get
            ' Get_Notes_Field fills this same instance, so after a parse its Truncated flag shows
            ' whether the note was cut to 256 characters.
            Return Me.NOTESVar
        End Get
        Friend Set(ByVal value As NOTES_CLASS)
            Me.NOTESVar = value
        End Set
    End Property
    Public Property TUNING As TUNING_CLASS
        Get
            Return Me.TUNINGVar
        End Get
        Friend Set(ByVal value As TUNING_CLASS)
            Me.TUNINGVar = value
        End Set
    End Property
    Public Property CALIBRATION_CHECKSUM As CHECKSUM_CLASS
        Get
            Return Me.CALIBRATION_CHECKSUMVar
        End Get
        Friend Set(ByVal value As CHECKSUM_CLASS)
            Me.CALIBRATION_CHECKSUMVar = value
        End Set
    End Property
    Public Property ARRAY As ARRAY_CLASS
        Get
            Return Me.ARRAYVar
        End Get
        Friend Set(ByVal value As ARRAY_CLASS)
            Me.ARRAYVar = value
        End Set
    End Property
    Public Property LOGGER As LOGGER_CLASS
        Get
            Return Me.LOGGERVar
        End Get
        Friend Set(ByVal value As LOGGER_CLASS)
            Me.LOGGERVar = value
        End Set
    End Property
#Region "GUI only"
    '################ REAL PROPERTIES ################
    Private REPRESENTATIONVar As CHANNEL_REPRESENTATION_CLASS
    Private EXPORTVar As EXPORT_CLASS
    Private SCALINGSVar As SCALINGS_CLASS
    Private FORMULASVar As FORMULAS_CLASS
    Private ASAPVar As ASAP_CLASS
    Private DISPLAYVar As DISPLAY_CLASS
    Private UNITVar As UNIT_CLASS
    Private ARRAY_EXTRA_PARAMETERSVar As ARRAY_EXTRA_PARAMETERS_CLASS
    Private STRUCTUREVARVar As STRUCTURE_CLASS
    Private FORMATVARVar As FORMAT_CLASS
    Private ECT_ID_Var As String
    Private DISPLAY_IDENTIFIERVar As DISPLAY_IDENTIFIER_CLASS
    Private DESCRIPTIONVar As DESCRIPTION_CLASS
    Private GROUP_VISIBILITYVar As GROUP_VISIBILITY_CLASS
    Public Property REPRESENTATION As CHANNEL_REPRESENTATION_CLASS
        Get
            Return REPRESENTATIONVar
        End Get
        Friend Set(ByVal value As CHANNEL_REPRESENTATION_CLASS)
            REPRESENTATIONVar = value
        End Set
    End Property
    Public Property EXPORT As EXPORT_CLASS
        Get
            Return EXPORTVar
        End Get
        Friend Set(ByVal value As EXPORT_CLASS)
            EXPORTVar = value
        End Set
    End Property
    Public Property SCALINGS As SCALINGS_CLASS
        Get
            Return SCALINGSVar
        End Get
        Friend Set(ByVal value As SCALINGS_CLASS)
            SCALINGSVar = value
        End Set
    End Property
    Public Property FORMULAS As FORMULAS_CLASS
        Get
            Return FORMULASVar
        End Get
        Friend Set(ByVal value As FORMULAS_CLASS)
            FORMULASVar = value
        End Set
    End Property
    Public Property ASAP As ASAP_CLASS
        Get
            Return ASAPVar
        End Get
        Friend Set(ByVal value As ASAP_CLASS)
            ASAPVar = value
        End Set
    End Property
    Public Property DISPLAY As DISPLAY_CLASS
        Get
            Return DISPLAYVar
        End Get
        Friend Set(ByVal value As DISPLAY_CLASS)
            DISPLAYVar = value
        End Set
    End Property
    Public Property UNIT As UNIT_CLASS
        Get
            Return UNITVar
        End Get
        Friend Set(ByVal value As UNIT_CLASS)
            UNITVar = value
        End Set
    End Property
    Public Property ARRAY_EXTRA_PARAMETERS As ARRAY_EXTRA_PARAMETERS_CLASS
        Get
            Return ARRAY_EXTRA_PARAMETERSVar
        End Get
        Friend Set(ByVal value As ARRAY_EXTRA_PARAMETERS_CLASS)
            ARRAY_EXTRA_PARAMETERSVar = value
        End Set
    End Property
    'Struttura
    Public Property STRUCTUREVAR As STRUCTURE_CLASS
        Get
            Return Me.STRUCTUREVARVar
        End Get
        Friend Set(ByVal value As STRUCTURE_CLASS)
            Me.STRUCTUREVARVar = value
        End Set
    End Property
    'Format
    Public Property FORMATVAR As FORMAT_CLASS
        Get
            Return Me.FORMATVARVar
        End Get
        Friend Set(ByVal value As FORMAT_CLASS)
            Me.FORMATVARVar = value
        End Set
    End Property
    'Struttura Id
    Public Property ECT_ID As String
        Get
            ' Set only by Get_Header from token 3 after the quote chain. It stays an empty string
            ' when the header fails before that token.
            Return ECT_ID_Var
        End Get
        Friend Set(ByVal value As String)
            ECT_ID_Var = value
        End Set
    End Property
    Public Property DISPLAY_IDENTIFIER As DISPLAY_IDENTIFIER_CLASS
        Get
            ' The readers write this object through indices 0 and 1 rather than replacing it.
            Return Me.DISPLAY_IDENTIFIERVar
        End Get
        Friend Set(ByVal value As DISPLAY_IDENTIFIER_CLASS)
            Me.DISPLAY_IDENTIFIERVar = value
        End Set
    End Property
    'Descripion
    Public Property DESCRIPTION As DESCRIPTION_CLASS
        Get
            Return Me.DESCRIPTIONVar
        End Get
        Friend Set(ByVal value As DESCRIPTION_CLASS)
            Me.DESCRIPTIONVar = value
        End Set
    End Property
    Public Property GROUP_VISIBILITY As GROUP_VISIBILITY_CLASS
        Get
            ' Exists on this object tells whether a valid visibility token was read; Visible is
            ' meaningful only then.
            Return GROUP_VISIBILITYVar
        End Get
        Friend Set(ByVal value As GROUP_VISIBILITY_CLASS)
            GROUP_VISIBILITYVar = value
        End Set
    End Property
#End Region
#End Region
End Class
