' Registers the window messages this program exchanges with other processes, looks up texts in a
' menu DataSet by language column, converts colours and bitmaps, narrows DataRow arrays, keeps the
' system awake, and maps numeric column type codes to and from .NET type names. GetMenuItem passes
' each text it finds to DatoCondito for argument substitution. ChangeHue calls TryColorFromAhsb
' once per pixel. AggiungiCampo depends on DBMsTypeName, which DBEFIdbTypeNumber mirrors in the
' other direction. Register_WM_ECTDN_x fills module-level message fields, so it has to run before
' any code compares incoming messages with them.
Imports System.Runtime.InteropServices
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Xml.Xsl


Public Module CommonModuleAC

    ''' <summary>
    ''' Byte-backed enum whose first member, UNDEFINED, has the value 0, so an unset field of this
    ''' type reads as UNDEFINED.
    ''' </summary>
    Public Enum ELFVarTypeS As Byte
        UNDEFINED
        UNSIGNED
        SIGNED
        FLOAT
    End Enum

    Private Structure TypexColor
        Dim iRedBit As Integer
        Dim iGreenBit As Integer
    End Structure

    Public Const lib_dwarf_analyze_Major = 3
    Public Const lib_dwarf_analyze_Minor = 3
    Public Const lib_dwarf_analyze_Build = 2
    Public Const lib_dwarf_analyze_Revision = 0

    ''' <summary>
    ''' SetThreadExecutionState is used by ValutoSeInibireStandBy and GetSysColor by GetRGBValue;
    ''' RegisterWindowMessage binds to the ANSI entry point, so the names passed to it are
    ''' marshalled as ANSI strings.
    ''' </summary>
    Private Declare Function SetThreadExecutionState Lib "kernel32" (ByVal esFlags As Integer) As Integer
    Public Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer
    Private Declare Function GetSysColor Lib "user32.dll" (ByVal nIndex As Integer) As Integer


    'Specifico di questo progetto
    Public Sub Register_WM_ECTDN_x()
        ' RegisterWindowMessage returns the same number to every process that registers the same
        ' string during the session, so windows of separate programs agree on these IDs; a return
        ' of 0 means registration failed. This must run before any window procedure tests messages
        ' against the WM_ECTDN_ fields.
        Dim messaggio As String

        messaggio = "TELLARODN_SENDDEBUGMESSAGE"
        WM_ECTDN_SENDDEBUGMESSAGE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_LANGUAGE"
        WM_ECTDN_LANGUAGE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_SAVE_WORKSPACE"
        WM_ECTDN_SAVE_WORKSPACE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_WORKSPACE_SAVED"
        WM_ECTDN_WORKSPACE_SAVED = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_CLOSE"
        WM_ECTDN_CLOSE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_COMMSTATUS"
        WM_ECTDN_COMMSTATUS = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_NOTIFY_REQUEST"
        WM_ECTDN_NOTIFY_REQUEST = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_NOTIFY"
        WM_ECTDN_NOTIFY = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_NOTIFY_WINDOWSTATE"
        WM_ECTDN_NOTIFY_WINDOWSTATE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_DEVICELISTSTATUSCHANGE"
        WM_ECTDN_DEVICELISTSTATUSCHANGE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_CALIBRATIONCOMMONPARAMETERCHANGED"
        WM_ECTDN_CALIBRATIONCOMMONGRAPHICPARAMETERCHANGED = RegisterWindowMessage(messaggio)
        messaggio = "TELLARODN_CALIBRATIONCOMMONBPVISIBILITYCHANGED"
        WM_ECTDN_CALIBRATIONCOMMONBPVISIBILITYCHANGED = RegisterWindowMessage(messaggio)
        messaggio = "TELLARODN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED"
        WM_ECTDN_CALIBRATIONCOMMONDYNAMICEDITPOINTCHANGED = RegisterWindowMessage(messaggio)
        messaggio = "TELLARODN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED"
        WM_ECTDN_CALIBRATIONCOMMONCONFIRMATIONSCHANGED = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_CEILING"
        WM_ECTDN_CEILING = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_ALIGN_TOP"
        WM_ECTDN_ALIGN_TOP = RegisterWindowMessage(messaggio)
        messaggio = "TELLARODN_ALIGN_LEFT"
        WM_ECTDN_ALIGN_LEFT = RegisterWindowMessage(messaggio)
        messaggio = "TELLARODN_ALIGN_HEIGHT"
        WM_ECTDN_ALIGN_HEIGHT = RegisterWindowMessage(messaggio)
        messaggio = "TELLARODN_ALIGN_WIDTH"
        WM_ECTDN_ALIGN_WIDTH = RegisterWindowMessage(messaggio)
        messaggio = "TELLARODN_TARGET_SCREEN_SCALE"
        WM_ECTDN_TARGET_SCREEN_SCALE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_RELOAD_DEVICE"
        WM_ECTDN_RELOAD_DEVICE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_WINDOWSTATE"
        WM_ECTDN_WINDOWSTATE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_RESET_MAIN_DEVICE"
        WM_ECTDN_RESET_MAIN_DEVICE = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_RESET_DEVICE_LIST"
        WM_ECTDN_RESET_DEVICE_LIST = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_SUSPENDCOMMUNICATION"
        WM_ECTDN_SUSPENDCOMMUNICATION = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_RESUMECOMMUNICATION"
        WM_ECTDN_RESUMECOMMUNICATION = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_CLEAR_CALIBRATION_PASSWORD"
        WM_ECTDN_CLEAR_CALIBRATION_PASSWORD = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_NEW_CALIBRATION_PASSWORD"
        WM_ECTDN_NEW_CALIBRATION_PASSWORD = RegisterWindowMessage(messaggio)

        messaggio = "TELLARODN_STORE_CURRENT_WORKSPACE_IN_REGISTRY"
        WM_ECTDN_STORE_CURRENT_WORKSPACE_IN_REGISTRY = RegisterWindowMessage(messaggio)
    End Sub


    ''' <summary>
    ''' Formats DATO with Arg through Stringclass.Sprintf and strips any %s left over. If that
    ''' changes the text, the changed text is the result. Otherwise a non-empty first argument is
    ''' appended on a new line, so DATO "Saved" with Arg {"file.txt"} gives "Saved", CRLF,
    ''' "file.txt" when formatting leaves the text unchanged. Finally one fixed company name is
    ''' swapped for another.
    ''' </summary>
    Public Function DatoCondito(ByVal DATO As String, ByVal Arg As String()) As String
        Dim objLibStringa As New Stringclass()
        Dim valore As String
        Dim formato As String = DATO

        valore = objLibStringa.Sprintf(formato, Arg, Nothing, Nothing, Nothing)
        valore = Replace(valore, "%s", "")
        If valore <> formato Then
            DATO = valore
        ElseIf ((Arg IsNot Nothing) AndAlso Arg.Length > 0) AndAlso Not String.IsNullOrEmpty(Arg(0)) Then
            DATO = DATO & vbCrLf & Arg(0)
        End If

        If DATO.Contains("ELVENO Technology S.r.l.") Then
            DATO = Replace(DATO, "ELVENO Technology S.r.l.", "GARNENO Control Systems Inc")
        End If
        Return DATO
    End Function

    ''' <summary>
    ''' Returns the text in column lingua of the row whose ID matches, run through DatoCondito with
    ''' arg. If no row matches, it retries once with IDDefault. It returns "" when the table is
    ''' missing, IDDefault is empty or neither ID matches. trovato is set True only when a row was
    ''' found.
    ''' </summary>
    Public Function GetMenuItem(ByVal MenuDb As Data.DataSet, ByVal tableName As String, ByVal lingua As String, ByVal ID As String, Optional ByVal IDDefault As String = "", Optional ByVal arg As String() = Nothing, Optional ByRef trovato As Boolean = False) As String
        Dim righe() As DataRow
        trovato = False
        If MenuDb.Tables(tableName) Is Nothing Then Return ""
        ' Single quotes are doubled so the ID stays one literal inside the Select filter: the ID
        ' it's becomes the filter ID = 'it''s'.
        righe = MenuDb.Tables(tableName).Select("ID = '" & Replace(ID, "'", "''") & "'")
        If righe.Length > 0 Then
            trovato = True
            ' The trailing Replace turns doubled quotes in the stored or formatted text back into
            ' single ones.
            Return DatoCondito(LandaVik.StringModule.StringaNonNull(righe(0).Item(lingua)), arg).Replace("''", "'")
        Else
            ' item non trovato
            If Not String.IsNullOrEmpty(IDDefault) Then
                righe = MenuDb.Tables(tableName).Select("ID = '" & Replace(IDDefault, "'", "''") & "'")
                If righe.Length > 0 Then
                    trovato = True
                    Return DatoCondito(LandaVik.StringModule.StringaNonNull(righe(0).Item(lingua)), arg).Replace("''", "'")
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End If
    End Function

    Public Sub SuperDebugPrintError(message As String)
    End Sub


    Public Sub SuperDebugPrint(message As String)
    End Sub

    Public Sub SuperDebugPrint(format As String, ParamArray message As Object())
    End Sub

#Region "ltECTLIB"

    'soluzione provvisoria fino a risoluzione del baco relativo
    Public Function CurrentMachineName() As String
        Return My.Computer.Name
    End Function

    Public Function CheckDev() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Splits a colour value with red in the low byte, green next and blue above. Example:
    ''' &amp;H336699 (3368601) gives blue = Int(3368601 / 65536) = 51, remainder 26265, green =
    ''' Int(26265 / 256) = 102, and red = 26265 - 26112 = 153.
    ''' </summary>
    Public Sub GetRGBComponentsFromLong(lSourceColor As Long, ByRef iRed As Integer, ByRef iGreen As Integer, ByRef iBlue As Integer)
        Dim lng As Long
        lng = GetRGBValue(lSourceColor)
        iBlue = Int(lng / 65536)
        lng = lng - iBlue * 65536
        iGreen = Int(lng / 256)
        iRed = (lng - iGreen * 256L)
    End Sub

    ''' <summary>
    ''' A value with the high flag bit set is a system colour reference: its low byte is used as the
    ''' GetSysColor index and that colour's current RGB is returned. Any other value passes through
    ''' unchanged.
    ''' </summary>
    Public Function GetRGBValue(Color As Long) As Long
        ' QBCOLOR could return color codes with the MSB byte or'ed
        If (Color And &H80000000) <> 0 Then
            Color = Color And &HFF&
            ' This is used to specify system colors
            ' "Control Panel Colors define system colors
            GetRGBValue = GetSysColor(CInt(Color))
        Else
            GetRGBValue = Color
        End If
    End Function

    ''' <summary>
    ''' Returns a copy of the bitmap with each pixel's hue rotated by HueChange_0_360 degrees,
    ''' keeping alpha, saturation and brightness; the source bitmap is only read. A change of 0
    ''' returns the copy without visiting any pixel.
    ''' </summary>
    Public Function ChangeHue(HueChange_0_360 As Single, myBitmap As Bitmap) As Bitmap
        Dim ChangedBitmap As Bitmap = CType(myBitmap.Clone, Bitmap)

        If HueChange_0_360 = 0 Then
            ChangeHue = ChangedBitmap
        Else

            Const MaxHue As Single = 360.0!
            Const MinHue As Single = 0.0!
            For xpos As Integer = 0 To myBitmap.Width - 1
                For ypos As Integer = 0 To myBitmap.Height - 1
                    Dim myColor As Color = myBitmap.GetPixel(xpos, ypos)
                    Dim ColorHue As Single = myColor.GetHue
                    ColorHue += HueChange_0_360
                    ' Wraps the shifted hue back into 0..360 once: 350 + 30 = 380 becomes 20, and
                    ' 10 - 30 = -20 becomes 340.
                    If ColorHue > MaxHue Then ColorHue -= 360.0!
                    If ColorHue < MinHue Then ColorHue += 360.0!

                    Dim NewColor As Color
                    ' A pixel whose conversion fails, for instance a hue still out of range after
                    ' one wrap, keeps the colour copied from the source.
                    If TryColorFromAhsb(myColor.A, ColorHue, myColor.GetSaturation, myColor.GetBrightness, NewColor) Then
                        ChangedBitmap.SetPixel(xpos, ypos, NewColor)
                    End If
                Next
            Next
            ChangeHue = ChangedBitmap
        End If
    End Function

    ''' <summary>
    ''' Sums R, G and B over the scanned pixels as Doubles and divides by the pixel count. For
    ''' example, red values 10 and 21 average to 15.5, which Convert.ToByte rounds to 16. Alpha is
    ''' not averaged and the result is opaque. The loops run from firstx to width - 1 and from
    ''' firsty to height - 1.
    ''' </summary>
    Public Function GetAverageColor(myBitmap As Bitmap, firstx As Integer, width As Integer, firsty As Integer, height As Integer) As Color
        Dim AverageColor As Color = Color.Black

        Dim red As Double = 0
        Dim green As Double = 0
        Dim blue As Double = 0
        Dim NumOfPixels As Integer = 0

        For x As Integer = firstx To width - 1
            For y As Integer = firsty To height - 1
                Dim mycolor As Color = myBitmap.GetPixel(x, y)
                red += mycolor.R
                green += mycolor.G
                blue += mycolor.B
                NumOfPixels += 1
            Next
        Next

        red /= NumOfPixels
        green /= NumOfPixels
        blue /= NumOfPixels

        If red > 255 Then red = 255
        If green > 255 Then green = 255
        If blue > 255 Then blue = 255

        AverageColor = Color.FromArgb(Convert.ToByte(red), Convert.ToByte(green), Convert.ToByte(blue))
        Return AverageColor
    End Function

    ''' <summary>
    ''' Converts alpha, hue, saturation and brightness to a Color. It returns False and leaves
    ''' result Black when any input is outside its range: alpha 0..255, hue 0..360, saturation and
    ''' brightness 0..1.
    ''' </summary>
    Private Function TryColorFromAhsb(
        alpha As Integer, hue_0_360 As Single, saturation_0_1 As Single, brightness_0_1 As Single, ByRef result As Color) As Boolean

        result = Color.Black

        If (alpha < 0 OrElse alpha > &HFF) Then
            TryColorFromAhsb = False
            Exit Function
        End If
        If (hue_0_360 < 0.0 OrElse hue_0_360 > 360) Then
            TryColorFromAhsb = False
            Exit Function
        End If
        If (saturation_0_1 < 0.0 OrElse saturation_0_1 > 1) Then
            TryColorFromAhsb = False
            Exit Function
        End If
        If (brightness_0_1 < 0.0 OrElse brightness_0_1 > 1) Then
            TryColorFromAhsb = False
            Exit Function
        End If

        If (0 = saturation_0_1) Then
            result = Color.FromArgb(alpha, Convert.ToInt32((brightness_0_1 * &HFF)), Convert.ToInt32((brightness_0_1 * &HFF)), Convert.ToInt32((brightness_0_1 * &HFF)))
        End If

        Dim fMax As Single, fMid As Single, fMin As Single
        Dim fSatx As Single

        ' fMax and fMin are the highest and lowest channel levels in 0..1. With brightness 0.5 and
        ' saturation 1 they are 1 and 0; with brightness 0.75 and saturation 0.5 they are 0.875
        ' and 0.625.
        If (0.5 < brightness_0_1) Then
            fMax = (brightness_0_1 - (brightness_0_1 * saturation_0_1) + saturation_0_1)
            fMin = (brightness_0_1 + (brightness_0_1 * saturation_0_1) - saturation_0_1)
        Else
            fMax = (brightness_0_1 + (brightness_0_1 * saturation_0_1))
            fMin = (brightness_0_1 - (brightness_0_1 * saturation_0_1))
        End If

        ' iSextant is the hue's 60-degree sector, taken before the hue is adjusted; a hue of 360
        ' gives sector 6, which the Case Else below treats like sector 0.
        Dim iSextant As Integer = CInt(Math.Floor((hue_0_360 / 60.0!)))
        If (300.0 <= hue_0_360) Then
            hue_0_360 -= 360.0!
        End If
        hue_0_360 /= 60.0!
        ' Turns the hue into a signed offset inside its sector pair, so the middle channel can be
        ' interpolated between fMin and fMax. Example with hue 90, saturation 1, brightness 0.5:
        ' sector 1, 90 / 60 = 1.5, minus 2 * Floor(2 / 2) gives -0.5. The odd sector then uses
        ' fMin - (-0.5 * 1) = 0.5, which scales to 128, so the result is RGB (128, 255, 0).
        hue_0_360 -= (2.0! * CSng(Math.Floor((((iSextant + 1.0!) Mod 6.0!) / 2.0!))))
        If (0 = iSextant Mod 2) Then
            fSatx = ((hue_0_360 * (fMax - fMin)) + fMin)
        Else
            fSatx = (fMin - (hue_0_360 * (fMax - fMin)))
        End If

        ' fMid and fMin are reused here to hold the 0..255 levels of the strongest and weakest
        ' channel; Convert.ToInt32 rounds halves to even, so 127.5 becomes 128.
        fMid = Convert.ToInt32((fMax * &HFF))
        Dim iSatx As Integer = Convert.ToInt32((fSatx * &HFF))
        fMin = Convert.ToInt32((fMin * &HFF))

        ' Each sector puts the strongest, middle and weakest level into a different channel order;
        ' in sector 1, red gets the middle level, green the strongest and blue the weakest.
        Select Case (iSextant)
            Case 1
                result = Color.FromArgb(alpha, iSatx, fMid, fMin)
            Case 2
                result = Color.FromArgb(alpha, fMin, fMid, iSatx)
            Case 3
                result = Color.FromArgb(alpha, fMin, iSatx, fMid)
            Case 4
                result = Color.FromArgb(alpha, iSatx, fMin, fMid)
            Case 5
                result = Color.FromArgb(alpha, fMid, fMin, iSatx)
            Case Else
                result = Color.FromArgb(alpha, fMid, iSatx, fMin)
        End Select

        TryColorFromAhsb = True
    End Function

    ''' <summary>
    ''' Loads the XSLT file, applies it to the XML file and writes the output to htmloutfile. Any
    ''' exception while loading or transforming makes it return False instead of propagating.
    ''' </summary>
    Public Function TransfromXMLAndXSLTInHTML(ByVal xmlfile As String, ByVal xslfile As String, ByVal htmloutfile As String) As Boolean

        Try
            Dim xct As XslCompiledTransform = New XslCompiledTransform
            xct.Load(xslfile)
            xct.Transform(xmlfile, htmloutfile)

            TransfromXMLAndXSLTInHTML = True
        Catch
            TransfromXMLAndXSLTInHTML = False
        End Try
    End Function

    ''' <summary>
    ''' Only when righe holds more than one row, narrows it to the rows whose Campo value equals
    ''' stringaesatta exactly. StrComp without a compare argument is case-sensitive, so rows "A",
    ''' "a", "A" searched with "A" leave two. If none match, righe becomes an empty array. A single
    ''' row is kept without comparing its value.
    ''' </summary>
    Public Sub RiduciRigheInBaseACase2(ByRef righe() As DataRow, ByVal Campo As String, ByVal stringaesatta As String, ByVal CheckIFValidated As Boolean, ByVal elforiented As Boolean)
        Dim c As Integer
        Dim i As Integer

        If righe.Length > 1 Then
            Dim righenew(righe.Length - 1) As DataRow

            c = 0
            For i = 0 To righe.Length - 1
                If StrComp(CStr(righe(i).Item(Campo)), stringaesatta) = 0 Then
                    righenew(c) = righe(i)
                    c = c + 1
                End If
            Next

            If c = 0 Then
                ReDim Preserve righe(-1)
                Exit Sub
            End If

            ReDim Preserve righenew(c - 1)
            righe = righenew
        End If

        ' When both CheckIFValidated and elforiented are set, the whole array is emptied if the
        ' first remaining row has a Validated column that is False; later rows are not examined.
        If CheckIFValidated Then
            If elforiented Then
                If righe.Length > 0 Then
                    If righe(0).Table.Columns.Contains("Validated") Then
                        If Not CBool(righe(0).Item("Validated")) Then
                            ReDim Preserve righe(-1)
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Row-view counterpart that does only the exact-match narrowing, with the same rules for a
    ''' single row and for no matches.
    ''' </summary>
    Public Sub RiduciRigheInBaseACase2(ByRef righe() As DataRowView, ByVal Campo As String, ByVal stringaesatta As String, ByVal CheckIFValidated As Boolean)
        Dim c As Integer
        Dim i As Integer

        If righe.Length > 1 Then
            Dim righenew(righe.Length - 1) As DataRowView

            c = 0
            For i = 0 To righe.Length - 1
                If StrComp(CStr(righe(i).Item(Campo)), stringaesatta) = 0 Then
                    righenew(c) = righe(i)
                    c = c + 1
                End If
            Next

            If c = 0 Then
                ReDim Preserve righe(-1)
                Exit Sub
            End If

            ReDim Preserve righenew(c - 1)
            righe = righenew
        End If
    End Sub

    ''' <summary>
    ''' Keeps the system awake on mains power or with the battery above 10%. BatteryLifePercent is a
    ''' 0..1 fraction, so 0.25 counts as 25 and keeps the request, while 0.08 counts as 8 and
    ''' releases it.
    ''' </summary>
    Public Sub ValutoSeInibireStandBy()
        Dim status As PowerStatus
        ' Mono has no power status (it throws): the system is then left as it is.
        Try : status = SystemInformation.PowerStatus : Catch ex As NotImplementedException : Return : End Try
        ' The flags include ES_CONTINUOUS, so the request stays in force for this thread until
        ' another call clears it. Below the threshold the request is cleared again.
        If (status.PowerLineStatus = PowerLineStatus.Online) Or (status.BatteryLifePercent * 100 > 10) Then
            ' prevents the sleep of the system
            SetThreadExecutionState(&H80000001 Or &H40)
        Else
            ' allows the sleep of the system again
            SetThreadExecutionState(&H80000000)
        End If
    End Sub

    ''' <summary>
    ''' Removes a trailing .USR suffix from username in place, ignoring case, and returns True only
    ''' when it did. For example, op1.Usr becomes op1, while a name that is exactly .usr is left as
    ''' it is because the name must be longer than the suffix.
    ''' </summary>
    Public Function CorreggiUserName(ByRef username As String) As Boolean
        CorreggiUserName = False
        If Len(username) > Len(".USR") AndAlso UCase(username).EndsWith(".USR") Then
            username = Left(username, Len(username) - Len(".USR"))
            CorreggiUserName = True
        End If
    End Function

    Public Function Get_ManageDisplayInXMLFormat() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Four Integer edges in the order Left, Top, Right, Bottom, the same field order as the Win32
    ''' RECT.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure


    ''' <summary>
    ''' Builds a new DataColumn named and captioned NameV, without adding it to any table; its .NET
    ''' type comes from DBMsTypeName(TypeV). When no DefaultValue is given, string columns default
    ''' to "", Boolean columns to False and all other types to 0.
    ''' </summary>
    Public Function AggiungiCampo(NameV As String, TypeV As Integer, Optional ByVal DefaultValue As Object = Nothing) As DataColumn
        Dim tmpCampo As DataColumn
        Dim objCampoType As Type

        objCampoType = Type.GetType(DBMsTypeName(TypeV))

        tmpCampo = New DataColumn(NameV, objCampoType) With
        {
            .Caption = NameV
        }

        Select Case TypeV
            Case LandaVik.dbELVENODbTypeNumber.String
                If DefaultValue Is Nothing Then
                    tmpCampo.DefaultValue = ""
                Else
                    tmpCampo.DefaultValue = DefaultValue
                End If
            Case LandaVik.dbELVENODbTypeNumber.Boolean
                If DefaultValue Is Nothing Then
                    tmpCampo.DefaultValue = False
                Else
                    tmpCampo.DefaultValue = DefaultValue
                End If
            Case Else
                If DefaultValue Is Nothing Then
                    tmpCampo.DefaultValue = 0
                Else
                    tmpCampo.DefaultValue = DefaultValue
                End If
        End Select

        AggiungiCampo = tmpCampo
    End Function

    'Restituisce l'equivalente di ltECTLib alla stringa tipo della colonna, passata come parametro. 
    Public Function DBEFIdbTypeNumber(ByVal tipo As String) As Integer
        ' Inverse of DBMsTypeName, except that System.Decimal also maps to the Double code, so a
        ' Decimal column comes back as System.Double after a round trip. Unknown names give 0.
        Select Case tipo
            Case "System.Boolean" : Return LandaVik.dbELVENODbTypeNumber.Boolean
            Case "System.Byte" : Return LandaVik.dbELVENODbTypeNumber.Byte
            Case "System.Int16" : Return LandaVik.dbELVENODbTypeNumber.Int16
            Case "System.Int32" : Return LandaVik.dbELVENODbTypeNumber.Int32
            Case "System.Double", "System.Decimal" : Return LandaVik.dbELVENODbTypeNumber.Double
            Case "System.String" : Return LandaVik.dbELVENODbTypeNumber.String
            Case Else : Return 0
        End Select
    End Function

    Public Function DBMsTypeName(ByVal tipo As Integer) As String
        ' Unknown codes give an empty string.
        Select Case tipo
            Case LandaVik.dbELVENODbTypeNumber.Boolean : Return "System.Boolean"
            Case LandaVik.dbELVENODbTypeNumber.Byte : Return "System.Byte"
            Case LandaVik.dbELVENODbTypeNumber.Int16 : Return "System.Int16"
            Case LandaVik.dbELVENODbTypeNumber.Int32 : Return "System.Int32"
            Case LandaVik.dbELVENODbTypeNumber.Double : Return "System.Double"
            Case LandaVik.dbELVENODbTypeNumber.String : Return "System.String"
            Case Else : Return ""
        End Select
    End Function


    Public Structure KeyValue
        Dim Key As String
        Dim Value As String
    End Structure

#End Region

End Module
