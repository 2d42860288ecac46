' Resolves one channel or calibration value from a project DataSet into an address, a byte count
' and a scaling, then decodes received bytes into a scaled number and a display string. One of the
' two Init methods is called first. It looks up the row and asks the shared communication object
' (mCommo) for the absolute address and byte count. It then copies the scaling and the signed,
' float and string flags, and on any miss resets the fields to an empty state.
' AssegnaValoreDaBuffer uses those fields to convert a buffer and stores the result for the
' getters, and GetParametriPerLettura can resolve the address later if no byte count is known yet.
Imports LandaVik
Imports LandaVik.LorneNex
Imports LandaVik.LorneNex.CommunicationLineTypeHelper
Imports ECTDbClassLibrary
Namespace TalvaLor
Public Class OnTheFlyChannel
    Implements ICloneable
    Public TemporaryReferenceChannelID As String   'Identificativo Reference Channel
    ''' <summary>
    ''' Source table of the resolved row, "CalibrationValues" or "Channels", which
    ''' GetParametriPerLettura passes back to the address lookup; it is empty after a failed init.
    ''' </summary>
    Public TemporaryDbTable As String
    ''' <summary>
    ''' Set only by InitAsELFOrientedCalibrationValue; InitAsChannel leaves it empty.
    ''' </summary>
    Public TemporaryDescriptorName As String
    Public DisplayIdentifier As String  'Identificativo Channel visualizzato (Channel in base al language number del progetto)
    ''' <summary>
    ''' Used for address resolution and for integer buffer decoding; Clone copies this reference as
    ''' it is, so clones share the same object.
    ''' </summary>
    Private mCommo As VallaLin.SyneBex
    ''' <summary>
    ''' MinEdit and MaxEdit come from Var_MinEdit and Var_MaxEdit for calibration values, and from
    ''' MinGraph and MaxGraph for channels.
    ''' </summary>
    Public MinEdit As Double
    Public MaxEdit As Double
    '-----------------------
    Private mDeviceName As String
    Private mChannelType As Short
    ''' <summary>
    ''' Replaced by the result of IndirizzoSToAssolutoDaContenuto on a successful lookup and reset
    ''' with Initialize() on every failure path.
    ''' </summary>
    Private mFullAddress As New GallaNor.AddressS
    Private mValueIsSigned As Boolean
    ''' <summary>
    ''' Written back by IndirizzoSToAssolutoDaContenuto through its ByRef argument; zero means
    ''' unresolved, and IsValid and GetParametriPerLettura test exactly that.
    ''' </summary>
    Private mNBytes As Integer
    Private mDtbScalingOrFormula As DtbScalingOrFormula        'Variiabile contenente il fattore di scala e/o la formula scalata
    ''' <summary>
    ''' Byte-order flag read from the Microchip table and passed to both buffer readers.
    ''' </summary>
    Private mMicrochipLsbMsb As Boolean
    ''' <summary>
    ''' AssegnaValoreDaBuffer checks the float flag before the string flag, so if both are set the
    ''' float path is used.
    ''' </summary>
    Private mValueIsFloat As Boolean
    Private mValueIsString As Boolean
    '--------Dati ultima lettura---------
    Private mLastValReadAsDouble As Double        'Ultimo valore numerico letto
    Private mLastValReadAsString As String        'Ultimo valore stringa letto
    ''' <summary>
    ''' Set True at the end of AssegnaValoreDaBuffer and cleared only by AzzeraValore.
    ''' </summary>
    Public EsitoUltimaLettura As Boolean
    '-----------------------------------
    Public Sub New(IN_ECTCommObj As VallaLin.SyneBex)
        Me.mCommo = IN_ECTCommObj               'l'oggetto 'mCommo' è solo un riferimento all'unico oggetto esistente che è il "Communication_Layer"
        ' Created here so the Init methods can assign its scaling and Clone can call Clone on it
        ' without a null check.
        Me.mDtbScalingOrFormula = New DtbScalingOrFormula()
        mNBytes = 0    'Inizializza numero di bytes a zero
        DisplayIdentifier = ""
    End Sub
    ''' <summary>
    ''' Resolves a calibration value by FactoryName = ID and CalibrationTypeID = DescriptorName. It
    ''' requires a non-empty ID, a DataSet and ElfOriented = True. Without these, or when the lookup
    ''' does not leave exactly one row of Type 1, the fields are reset to empty. Returns True only
    ''' when a byte count above zero and a valid address were obtained.
    ''' </summary>
    Public Function InitAsELFOrientedCalibrationValue(ByVal DescriptorName As String, ByVal ID As String, ByVal db As DataSet, ByVal DeviceKey As String,
                                                      ByVal ElfOriented As Boolean, ByVal language_number As Integer, ByVal online As Boolean) As Boolean
        If ID = "" Or db Is Nothing Or Not ElfOriented Then
            Me.TemporaryReferenceChannelID = ""
            Me.TemporaryDbTable = ""
            Me.TemporaryDescriptorName = ""
            mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
            Me.mValueIsSigned = False
            mNBytes = 0
        Else
            mDeviceName = DeviceKey
            Me.TemporaryReferenceChannelID = ID
            Me.TemporaryDbTable = "CalibrationValues"
            Me.TemporaryDescriptorName = DescriptorName
            ' Read before anything else, so a DataSet with no Microchip table, or with no rows in
            ' it, throws here.
            Me.mMicrochipLsbMsb = db.Tables("Microchip").Rows(0)("MC_LSBMSB")
            Dim commLineTypeStr As String
            Dim commLine As String
            commLineTypeStr = FromCodeToString(CommunicationLineType.[Nothing])
            commLine = ""
            ' commLine is filled only when the table, its Line column and at least one row all
            ' exist; otherwise it stays empty.
            If db.Tables.Contains("CommunicationLineSettings") Then
                If db.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                    If db.Tables("CommunicationLineSettings").Rows.Count > 0 Then
                        commLine = db.Tables("CommunicationLineSettings").Rows(0)("Line")
                    End If
                End If
            End If
            '.......................
            If TemporaryReferenceChannelID <> "" Then   'solo se l'identificatore associato al channel non è vuoto
                ' Single quotes are doubled so that IDs with an apostrophe stay valid inside the
                ' DataTable.Select filter; for example A'B becomes 'A''B'.
                Dim mySearch As String = "(FactoryName = '" & Replace(TemporaryReferenceChannelID, "'", "''") & "') AND (CalibrationTypeID = '" & Replace(DescriptorName, "'", "''") & "')"
                ' The Validated condition is added only when the table has that column, so tables
                ' without it can still be queried.
                If db.Tables("CalibrationValues").Columns.Contains("Validated") And ElfOriented Then
                    mySearch = mySearch & " AND (Validated=True)"
                End If
                Dim rowB() As DataRow = db.Tables("CalibrationValues").Select(mySearch)
                ' rowB is checked for Nothing and for its length after this call, and only a
                ' single remaining row counts as found.
                GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(rowB, "FactoryName", TemporaryReferenceChannelID, True, ElfOriented) 'ECTCP-1278
                If Not rowB Is Nothing Then
                    If rowB.Length = 1 Then    'Riga singola trovata
                        ' Val gives 0 for non-numeric text, so only a Type of exactly 1 is
                        ' accepted below.
                        Me.mChannelType = Val(rowB(0)("Type"))
                        If Me.mChannelType = 1 Then 'Es channel seriale su linea Uart
                            ' Unlike InitAsChannel, the lookup receives the table and descriptor
                            ' names here; it writes the byte count into mNBytes.
                            mFullAddress = GetCommo().IndirizzoSToAssolutoDaContenuto(online, mDeviceName, "CalibrationValues", DescriptorName, Me.TemporaryReferenceChannelID, Me.mNBytes)
                            Dim scale As New GallaNor.ScaleConverter
                            ' Calibration values take their scaling from CalibrationScalings by
                            ' Var_ScalingID; a clone of the converter is what gets stored.
                            GallaNor.EvneZa.GetScalingParameters(rowB(0), db.Tables("CalibrationScalings"), "Var_ScalingID", scale)
                            Me.mDtbScalingOrFormula.scaling = CType(scale.Clone(), GallaNor.ScaleConverter)
                            ' Here the signed flag comes straight from the signed column, while
                            ' InitAsChannel derives it from Type.
                            Me.mValueIsSigned = rowB(0)("signed")
                            If rowB(0).Table.Columns.Contains("ELFVarType") Then
                                ' Val returns 0 for non-numeric text, and CByte raises an overflow
                                ' for values outside 0–255.
                                Me.mValueIsFloat = GallaNor.EvneZa.IsFloat(CByte(Val(rowB(0)("ELFVarType"))))
                            Else
                                Me.mValueIsFloat = False
                            End If
                            Me.mValueIsString = False

                            Me.MinEdit = CDbl(rowB(0)("Var_MinEdit"))
                            Me.MaxEdit = CDbl(rowB(0)("Var_MaxEdit"))
                            ' The column name is built from the language number, so 2 gives
                            ' VarNameL2; Str puts a leading space before positive numbers, hence
                            ' the Trim.
                            DisplayIdentifier = rowB(0)("VarNameL" & Str(language_number).Trim)

                        Else
                            ' A row of any other Type leaves the value unresolved, so the final
                            ' return is False.
                            TemporaryReferenceChannelID = ""
                            TemporaryDbTable = ""
                            TemporaryDescriptorName = ""
                            mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"

                            Me.mValueIsSigned = False
                            mNBytes = 0
                            DisplayIdentifier = ""
                        End If
                    Else       'Riga non esistente
                        TemporaryReferenceChannelID = ""
                        TemporaryDbTable = ""
                        TemporaryDescriptorName = ""
                        mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
                        Me.mValueIsSigned = False
                        mNBytes = 0
                        DisplayIdentifier = ""
                    End If
                Else
                    TemporaryReferenceChannelID = ""
                    TemporaryDbTable = ""
                    TemporaryDescriptorName = ""
                    mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
                    Me.mValueIsSigned = False
                    mNBytes = 0
                    DisplayIdentifier = ""
                End If
            Else
                TemporaryReferenceChannelID = ""
                TemporaryDbTable = ""
                TemporaryDescriptorName = ""
                mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
                Me.mValueIsSigned = False
                mNBytes = 0
                DisplayIdentifier = ""
            End If
        End If
        ' Both conditions must hold, so a byte count without a valid address still returns False.
        Return (mNBytes > 0 And mFullAddress.IsOK())
    End Function

    ''' <summary>
    ''' Resolves an entry of the Channels table by name (FactoryName) or by index (TabAdr). A
    ''' numeric ID, or '*' followed by digits, is treated as an index, and anything else is searched
    ''' by name. When ElfOriented is False, a name match is converted to its TabAdr and searched
    ''' again by index. extraRecordSearchCondition is appended to the filters as raw text, so it
    ''' must be empty or begin with a connective such as AND. Returns True only with a byte count
    ''' above zero and a valid address.
    ''' </summary>
    Public Function InitAsChannel(ByVal ReferenceChannelID As String, ByVal db As DataSet, ByVal DeviceKey As String,
                                  ByVal ElfOriented As Boolean, ByVal language_number As Integer, ByVal online As Boolean, Optional ByVal extraRecordSearchCondition As String = "") As Boolean
        If ReferenceChannelID = "" Or db Is Nothing Then
            TemporaryReferenceChannelID = ""
            TemporaryDbTable = ""
            TemporaryDescriptorName = ""
            mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
            Me.mValueIsSigned = False
            mNBytes = 0
        Else
            ' The device key is upper-cased here, but not in InitAsELFOrientedCalibrationValue.
            mDeviceName = DeviceKey.ToUpper()
            Me.TemporaryReferenceChannelID = ReferenceChannelID
            Me.TemporaryDbTable = "Channels"
            Me.TemporaryDescriptorName = ""
            Dim filterIdentifier As String = ""
            Me.mMicrochipLsbMsb = db.Tables("Microchip").Rows(0)("MC_LSBMSB")
            Dim commLineTypeStr As String
            Dim commLine As String
            commLineTypeStr = FromCodeToString(CommunicationLineType.[Nothing])
            commLine = ""
            If db.Tables.Contains("CommunicationLineSettings") Then
                If db.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                    If db.Tables("CommunicationLineSettings").Rows.Count > 0 Then
                        commLine = db.Tables("CommunicationLineSettings").Rows(0)("Line")
                    End If
                End If
            End If
            '.......................
            Dim onlyByIndex As Boolean = False
            ' ID '12' becomes '*12', and '*12' stays as it is; both end with onlyByIndex = True.
            ' An ID such as 'Speed' stays a name search, and '*' alone also stays a name search
            ' because of the length check.
            If IsNumeric(TemporaryReferenceChannelID) Then
                filterIdentifier = "*" & TemporaryReferenceChannelID
            Else
                filterIdentifier = TemporaryReferenceChannelID
            End If

            If filterIdentifier.StartsWith("*") Then
                If filterIdentifier.Length > 1 Then
                    If IsNumeric(filterIdentifier.Substring(1, filterIdentifier.Length - 1)) Then
                        onlyByIndex = True
                    End If
                End If
            End If


            If filterIdentifier <> "" Then   'solo se l'identificatore associato al channel non è vuoto
                Dim rowB() As DataRow

                If Not onlyByIndex Then

                    Dim mySearch As String = "(FactoryName = '" & Replace(TemporaryReferenceChannelID, "'", "''") & "')"

                    ' The Validated condition and extraRecordSearchCondition are both appended
                    ' only when the column exists and ElfOriented is True.
                    If db.Tables("Channels").Columns.Contains("Validated") And ElfOriented Then
                        mySearch = mySearch & " AND (Validated=True) " & extraRecordSearchCondition
                    End If
                    rowB = db.Tables("Channels").Select(mySearch)
                    GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(rowB, "FactoryName", TemporaryReferenceChannelID, True, ElfOriented) 'ECTCP-1278

                    If (rowB IsNot Nothing) AndAlso (rowB.Length > 0) Then

                        ' The TabAdr of the first name match replaces filterIdentifier (TabAdr 7
                        ' gives '*7') and the rows are selected again by that index, so the
                        ' address lookup below receives the index form.
                        If Not ElfOriented Then
                            ' if match found by name, try to find using the indexes.
                            Dim theRowIndex As Integer = rowB(0)("TabAdr")

                            filterIdentifier = "*" & CStr(theRowIndex).Trim()
                            rowB = db.Tables("Channels").Select("TabAdr=" & theRowIndex & " " & extraRecordSearchCondition)
                        End If
                    End If

                Else
                    ' The '*' is stripped from the trimmed original ID, so '12', ' 12' and '*12'
                    ' all give the key '12'.
                    Dim channelQueryKey As String = ""
                    Dim TemporaryReferenceChannelIDTrim = TemporaryReferenceChannelID.Trim()

                    If TemporaryReferenceChannelIDTrim.StartsWith("*") And TemporaryReferenceChannelIDTrim.Length > 1 Then
                        channelQueryKey = TemporaryReferenceChannelIDTrim.Substring(1, TemporaryReferenceChannelIDTrim.Length - 1)
                    Else
                        channelQueryKey = TemporaryReferenceChannelIDTrim
                    End If

                    If channelQueryKey <> "" Then

                        If IsNumeric(channelQueryKey) Then
                            Try
                                ' CInt normalises the key: '007' becomes '7' and '7.6' rounds to
                                ' '8'; a value outside the Integer range throws and leaves rowB as
                                ' Nothing.
                                channelQueryKey = CInt(channelQueryKey).ToString().Trim()
                                rowB = db.Tables("Channels").Select("TabAdr=" & channelQueryKey & " " & extraRecordSearchCondition)
                            Catch e0 As Exception
                                rowB = Nothing
                            End Try
                        Else
                            rowB = Nothing
                        End If
                    Else
                        rowB = Nothing
                    End If

                End If

                If Not rowB Is Nothing Then
                    ' Exactly one row is required; zero or several matches reset the fields.
                    If rowB.Length = 1 Then    'Riga singola trovata
                        Me.mChannelType = Val(rowB(0)("Type"))
                        ' The table and descriptor are passed empty and the possibly rewritten
                        ' filterIdentifier is used, so index-form '*n' keys reach the address
                        ' lookup.
                        mFullAddress = GetCommo().IndirizzoSToAssolutoDaContenuto(online, mDeviceName, "", "", filterIdentifier, Me.mNBytes)
                        Dim scale As New GallaNor.ScaleConverter
                        ' Channels use Channel_ScalingID instead of Var_ScalingID.
                        GallaNor.EvneZa.GetScalingParameters(rowB(0), db.Tables("CalibrationScalings"), "Channel_ScalingID", scale)
                        Me.mDtbScalingOrFormula.scaling = CType(scale.Clone(), GallaNor.ScaleConverter)
                        ' Here the signed flag is derived from Type through IsSigned instead of
                        ' being read from a column.
                        Me.mValueIsSigned = GallaNor.EvneZa.IsSigned(CShort(Val(rowB(0)("Type"))))
                        If rowB(0).Table.Columns.Contains("ELFVarType") Then
                            Me.mValueIsFloat = GallaNor.EvneZa.IsFloat(CByte(Val(rowB(0)("ELFVarType"))))
                        Else
                            Me.mValueIsFloat = False
                        End If
                        ' Type 1024 marks a string channel; it is decoded as text unless
                        ' ELFVarType also marked it as float.
                        If CShort(Val(rowB(0)("Type"))) = 1024 Then
                            Me.mValueIsString = True
                        Else
                            Me.mValueIsString = False
                        End If
                        Me.MinEdit = CDbl(rowB(0)("MinGraph"))
                        Me.MaxEdit = CDbl(rowB(0)("MaxGraph"))
                        DisplayIdentifier = rowB(0)("VarNameL" & Str(language_number).Trim)
                    Else       'Riga non esistente
                        TemporaryReferenceChannelID = ""
                        TemporaryDbTable = ""
                        TemporaryDescriptorName = ""
                        mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
                        Me.mValueIsSigned = False
                        mNBytes = 0
                        DisplayIdentifier = ""
                    End If
                Else
                    TemporaryReferenceChannelID = ""
                    TemporaryDbTable = ""
                    TemporaryDescriptorName = ""
                    mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
                    Me.mValueIsSigned = False
                    mNBytes = 0
                    DisplayIdentifier = ""
                End If
            Else
                TemporaryReferenceChannelID = ""
                TemporaryDbTable = ""
                TemporaryDescriptorName = ""
                mFullAddress.Initialize()                  'Inizializza punto-canale a valori "Error"
                Me.mValueIsSigned = False
                mNBytes = 0
                DisplayIdentifier = ""
            End If
        End If
        Return (mNBytes > 0 And mFullAddress.IsOK())
    End Function

    ''' <summary>
    ''' Tests only the byte count, not the address, so it can be True where the Init method returned
    ''' False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return Me.mNBytes > 0
    End Function

    ''' <summary>
    ''' Clears only the stored result and leaves the resolved address, byte count and scaling in
    ''' place.
    ''' </summary>
    Public Sub AzzeraValore()
        mLastValReadAsDouble = 0
        mLastValReadAsString = ""
        EsitoUltimaLettura = False
    End Sub

    ''' <summary>
    ''' Decodes the first mNBytes of a received buffer according to the flags set by the Init
    ''' methods. It computes (v*G1+O1)/(v*G2+O2), then multiplies by G3 and adds O3. For example,
    ''' G2=0, O2=1, G1=2, O1=0, G3=1, O3=5 and a raw 10 give 20/1 = 20, then 25. A zero divisor
    ''' gives 0 before the last step, so the result is O3.
    ''' </summary>
    Public Sub AssegnaValoreDaBuffer(ByRef CanRxBuffer() As Byte)  'fa parte di CanDecoder
        ' Starts as False when it is passed to the buffer readers.
        Dim fForcedLittleEndian As Boolean
        If mValueIsFloat Then
            Dim ValoreNum As Double

            ValoreNum = GallaNor.MathModule.GeneralReadFloatDataFromBuffer(CanRxBuffer, Me.mNBytes, Me.mMicrochipLsbMsb, fForcedLittleEndian)
            Dim divisor As Double
            divisor = ValoreNum * Me.mDtbScalingOrFormula.scaling.G2 + Me.mDtbScalingOrFormula.scaling.O2
            If divisor <> 0 Then
                ValoreNum = (ValoreNum * Me.mDtbScalingOrFormula.scaling.G1 + Me.mDtbScalingOrFormula.scaling.O1) / divisor
            Else
                ValoreNum = 0
            End If
            ValoreNum = ValoreNum * Me.mDtbScalingOrFormula.scaling.G3 + Me.mDtbScalingOrFormula.scaling.O3
            mLastValReadAsDouble = ValoreNum
            ' Commas in the formatted text are turned into points, so the stored string always
            ' uses '.' as the separator.
            mLastValReadAsString = Replace(NUM_to_STRINGA_decimali_significativi(mLastValReadAsDouble, 10, "."), ",", ".")
        ElseIf Me.mValueIsString Then
            ' String channels are turned into hex text and back into characters. The numeric value
            ' is the code of the first character ('A' gives 65), or 0 for an empty string. A first
            ' character above code 255 makes Convert.ToByte throw.
            Dim valHex As String = FromOneBasedByteArrayToPureHexStringWithout0X(Me.mNBytes, False, CanRxBuffer)
            mLastValReadAsString = STRING_FROM_HEX(valHex, Me.mNBytes)
            If mLastValReadAsString.Length > 0 Then
                mLastValReadAsDouble = Convert.ToDouble(Convert.ToByte(CChar(mLastValReadAsString.Substring(0, 1))))
            Else
                mLastValReadAsDouble = 0
            End If
        Else
            Dim ValoreNum As Double

            ValoreNum = Me.mCommo.GeneralReadDataFromBuffer(CanRxBuffer, Me.mNBytes, Me.mMicrochipLsbMsb, fForcedLittleEndian)
            If Me.mValueIsSigned Then
                ' Sign extension by byte width: ValoreApp becomes 256^mNBytes and values in the
                ' upper half are shifted down. With 2 bytes it is 65536, so 65535 becomes -1 while
                ' 32767 stays as it is.
                Dim i As Integer
                Dim ValoreApp As Double
                ValoreApp = 1
                For i = 1 To Me.mNBytes
                    ValoreApp = ValoreApp * 256
                Next i
                If ValoreNum >= (ValoreApp / 2) Then
                    ValoreNum = ValoreNum - ValoreApp
                End If
            End If

            ' Same scaling steps as the float branch, applied after the sign extension.
            Dim divisor As Double
            divisor = ValoreNum * Me.mDtbScalingOrFormula.scaling.G2 + Me.mDtbScalingOrFormula.scaling.O2
            If divisor <> 0 Then
                ValoreNum = (ValoreNum * Me.mDtbScalingOrFormula.scaling.G1 + Me.mDtbScalingOrFormula.scaling.O1) / divisor
            Else
                ValoreNum = 0
            End If
            ValoreNum = ValoreNum * Me.mDtbScalingOrFormula.scaling.G3 + Me.mDtbScalingOrFormula.scaling.O3
            mLastValReadAsDouble = ValoreNum
            mLastValReadAsString = Replace(NUM_to_STRINGA_decimali_significativi(mLastValReadAsDouble, 10, "."), ",", ".")
        End If
        ' Reached at the end of every branch, including string values that decode to empty text.
        EsitoUltimaLettura = True
    End Sub
    Public Function GetUEsitoUltimaLettura() As Boolean
        Return EsitoUltimaLettura
    End Function

    Public Function GetUltimoValoreNumericoLetto() As Double
        Return Me.mLastValReadAsDouble
    End Function
    Public Function GetUltimoValoreStringaLetto() As String
        Return Me.mLastValReadAsString
    End Function
    '-------------------
    Public Function GetChannelType() As Integer
        Return Me.mChannelType
    End Function
    Public Function GetValueIsString() As Boolean
        Return Me.mValueIsString
    End Function
    Public Function GetValueIsSigned() As Boolean
        Return Me.mValueIsSigned
    End Function
    Public Function GetValueIsFloat() As Boolean
        Return Me.mValueIsFloat
    End Function
    Public Function GetDeviceName() As String
        Return Me.mDeviceName
    End Function
    Public Function GetFullAddress() As GallaNor.AddressS
        Return Me.mFullAddress
    End Function
    Public Function GetNBytes() As Integer
        Return Me.mNBytes
    End Function
    Public Function GetDtbScalingOrFormula() As DtbScalingOrFormula
        Return Me.mDtbScalingOrFormula
    End Function
    Public Function GetCommo() As VallaLin.SyneBex
        Return Me.mCommo
    End Function

    Public Function GetMinEdit() As Double
        Return Me.MinEdit
    End Function
    Public Function GetMaxEdit() As Double
        Return Me.MaxEdit
    End Function

    ''' <summary>
    ''' Returns the read parameters and resolves them on demand. If no byte count is known and an ID
    ''' remains, it calls the address lookup with the stored table and descriptor, using the same
    ''' '*' prefix for numeric IDs as InitAsChannel. A failed Init clears the ID, so no lookup is
    ''' retried. The ByRef outputs are written only when it returns True.
    ''' </summary>
    Public Function GetParametriPerLettura(ByVal On_Line_mode As Boolean, ByRef IO_Fulladdress As GallaNor.AddressS, ByRef IO_NBytes As Integer, ByRef IO_Signed As Boolean) As Boolean
        Dim OnTheFlyIdentifier As String
        If mNBytes = 0 Then
            If IsNumeric(TemporaryReferenceChannelID) Then
                OnTheFlyIdentifier = "*" & TemporaryReferenceChannelID
            Else
                OnTheFlyIdentifier = TemporaryReferenceChannelID
            End If
            If OnTheFlyIdentifier <> "" Then   ' solo se non ho già esaminato questo parametro
                Me.mFullAddress = mCommo.IndirizzoSToAssolutoDaContenuto(On_Line_mode, Me.mDeviceName, Me.TemporaryDbTable, Me.TemporaryDescriptorName, OnTheFlyIdentifier, Me.mNBytes)
            End If
        End If
        If mNBytes > 0 Then
            IO_Fulladdress = Me.mFullAddress
            IO_NBytes = Me.mNBytes
            IO_Signed = Me.mValueIsSigned
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' MemberwiseClone copies the value fields and the mCommo reference; the scaling and the
    ''' address are then replaced with their own Clone results, so the copy does not reach the
    ''' original's objects through these two fields.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim theclone As OnTheFlyChannel
        theclone = MemberwiseClone()
        theclone.mDtbScalingOrFormula = CType(Me.mDtbScalingOrFormula.Clone(), DtbScalingOrFormula)
        theclone.mFullAddress = CType(Me.mFullAddress.Clone(), GallaNor.AddressS)
        Return theclone
    End Function

End Class
End Namespace
