' Converts between raw binary codes and engineering values using a rational transform followed by
' a linear one: engineering = ((raw*G1 + O1) / (raw*G2 + O2)) * G3 + O3. The Bintoing* and
' IngOrigToScaledIng* functions apply that formula forward. The Ingtobin* and
' IngToIng_Scaled_to_Orig* functions invert it as u = (eng - O3) / G3, raw = (u*O2 - O1) / (G1 -
' u*G2). They then clamp the result to the range a field of the given byte or bit width can hold
' and report the clamping through a ByRef flag. Most paths share the IsIdentity shortcut.
' GetRealValueReallignedToPossibleValueIfNecessary chains an inverse and a forward call to snap a
' value onto a representable code.
Imports System.Numerics
Imports LandaVik.StringModule

Public Class ScaleConverter
    Implements ICloneable

#Region "Variables"
    Private ReadOnly m_Type As Integer
    Private m_LimitType As Integer
    Private ReadOnly m_LimitMode As Integer
    Private ReadOnly m_RangeCorrectionMode As Integer
    Private ReadOnly m_EquiSpacedBPCount As Integer
    ''' <summary>
    ''' G1/O1 form the numerator and G2/O2 the denominator of the rational stage. G3/O3 are applied
    ''' afterwards as an outer gain and offset. Only the first four can change after construction,
    ''' through the Set* methods.
    ''' </summary>
    Private m_G1 As Double
    Private m_O1 As Double
    Private m_G2 As Double
    Private m_O2 As Double
    Private ReadOnly m_G3 As Double ' default 1
    Private ReadOnly m_O3 As Double ' default 0
#End Region

#Region "Properties"
    Public ReadOnly Property G1() As Double
        Get
            Return m_G1
        End Get
    End Property


    Public ReadOnly Property O1() As Double
        Get
            Return m_O1
        End Get
    End Property


    Public ReadOnly Property G2() As Double
        Get
            Return m_G2
        End Get
    End Property


    Public ReadOnly Property O2() As Double
        Get
            Return m_O2
        End Get
    End Property


    Public ReadOnly Property G3() As Double
        Get
            Return m_G3
        End Get
    End Property


    Public ReadOnly Property O3() As Double
        Get
            Return m_O3
        End Get
    End Property


    Public ReadOnly Property Type() As Integer
        Get
            Return m_Type
        End Get
    End Property
    ''' <summary>
    ''' See ScaleConverterLimitTypeEnum
    ''' </summary>
    Public Property LimitType() As Integer
        Get
            Return m_LimitType
        End Get
        Set(ByVal Value As Integer)
            m_LimitType = Value
        End Set
    End Property
    ''' <summary>
    ''' See ScaleConverterLimitModeEnum
    ''' </summary>
    Public ReadOnly Property Limitmode() As Integer
        Get
            Return m_LimitMode
        End Get
    End Property

    Public ReadOnly Property RangeCorrectionModeForEquiSpacedBP() As Integer
        Get
            Return m_RangeCorrectionMode
        End Get
    End Property

    Public ReadOnly Property EquiSpacedBPCount() As Integer
        Get
            Return m_EquiSpacedBPCount
        End Get
    End Property
#End Region

#Region "Metodi"
    ''' <summary>
    ''' The setters change a single coefficient with no check. A caller can leave the object in a
    ''' state that IsValid rejects, for example by setting G2 and O2 both to 0.
    ''' </summary>
    Public Sub SetG1(ByVal in_g1 As Double)
        m_G1 = in_g1
    End Sub
    Public Sub SetG2(ByVal in_g2 As Double)
        m_G2 = in_g2
    End Sub
    Public Sub SetO1(ByVal in_o1 As Double)
        m_O1 = in_o1
    End Sub

    Public Sub SetO2(ByVal in_o2 As Double)
        m_O2 = in_o2
    End Sub
    ''' <summary>
    ''' MemberwiseClone copies every field. All fields are Integer or Double, so the clone shares
    ''' nothing with the source, and Set* calls on one do not affect the other.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return DirectCast(MemberwiseClone(), ScaleConverter)
    End Function
    ''' <summary>
    ''' Rejects a numerator that is identically zero (G1 = O1 = 0) or a denominator that is
    ''' identically zero (G2 = O2 = 0). For example, 1,0,0,0 is invalid because raw*0 + 0 is 0 for
    ''' every raw. Values of G3 and O3 are not checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        If (m_G1 = 0 And m_O1 = 0) Or (m_G2 = 0 And m_O2 = 0) Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Compares only the six coefficients, each within an absolute tolerance of 1e-7. Two
    ''' converters that differ only in Type, LimitType, LimitMode or the equi-spaced fields are
    ''' reported equal.
    ''' </summary>
    Public Overloads Function IsEqual(ByVal other As ScaleConverter) As Boolean
        Return (Math.Abs(m_G1 - other.m_G1) < 0.0000001 AndAlso
            Math.Abs(m_O1 - other.m_O1) < 0.0000001 AndAlso
            Math.Abs(m_G2 - other.m_G2) < 0.0000001 AndAlso
            Math.Abs(m_O2 - other.m_O2) < 0.0000001 AndAlso
            Math.Abs(m_G3 - other.m_G3) < 0.0000001 AndAlso
            Math.Abs(m_O3 - other.m_O3) < 0.0000001)
    End Function
#End Region

#Region "Costruttori"

    ''' <summary>
    ''' Crea un oggetto Scaleconverter "neutro", che non trasforma nulla (trasformazione identità).
    ''' </summary>
    Public Sub New()
        'costruttore vuoto dovuto al tentativo di deserializzazione di Advanced Chart
        Me.m_Type = 1
        ' The field values 1,0,0,1,1,0 are exactly the ones IsIdentity tests for, so a default
        ' instance takes the identity shortcut in every conversion that uses it.
        Me.m_LimitType = 0
        Me.m_LimitMode = 0
        Me.m_RangeCorrectionMode = 0
        Me.m_EquiSpacedBPCount = 0

        m_G1 = 1
        m_O1 = 0
        m_G2 = 0
        m_O2 = 1

        m_G3 = 1
        m_O3 = 0

        Me.m_G1 = 1
        Me.m_O1 = 0
        Me.m_G2 = 0
        Me.m_O2 = 1

        Me.m_G3 = 1
        Me.m_O3 = 0

        Me.m_Type = 1
        Me.m_LimitType = 0
        Me.m_LimitMode = 0
        Me.m_RangeCorrectionMode = 0
        Me.m_EquiSpacedBPCount = 0
    End Sub

    ''' <summary>
    ''' The identity defaults are written first and then overwritten by the arguments. The optional
    ''' G3/O3 defaults of 1 and 0 leave the outer linear stage neutral when only the four rational
    ''' coefficients are given.
    ''' </summary>
    Public Sub New(ByVal in_g1 As Double, ByVal in_o1 As Double, ByVal in_g2 As Double, ByVal in_o2 As Double,
            Optional ByVal in_g3 As Double = 1, Optional ByVal in_o3 As Double = 0, Optional ByVal in_Type As Integer = 1,
            Optional ByVal in_LimitType As Integer = 0, Optional ByVal in_LimitMode As Integer = 0,
            Optional ByVal in_RangeCorrectionModeForEquiSpacedBP As Integer = 0, Optional ByVal in_EquiSpacedBPCount As Integer = 0)

        Me.m_Type = 1
        Me.m_LimitType = 0
        Me.m_LimitMode = 0
        Me.m_RangeCorrectionMode = 0
        Me.m_EquiSpacedBPCount = 0

        Me.m_G1 = 1
        Me.m_O1 = 0
        Me.m_G2 = 0
        Me.m_O2 = 1

        Me.m_G3 = 1
        Me.m_O3 = 0

        Me.m_G1 = in_g1
        Me.m_O1 = in_o1
        Me.m_G2 = in_g2
        Me.m_O2 = in_o2

        Me.m_G3 = in_g3
        Me.m_O3 = in_o3

        Me.m_Type = in_Type
        Me.m_LimitType = in_LimitType
        Me.m_LimitMode = in_LimitMode
        Me.m_RangeCorrectionMode = in_RangeCorrectionModeForEquiSpacedBP
        Me.m_EquiSpacedBPCount = in_EquiSpacedBPCount
    End Sub

    ''' <summary>
    ''' Starts from the identity state so that a row that cannot be read still yields a usable
    ''' converter.
    ''' </summary>
    Public Sub New(ByVal scalingDataRow As DataRow) 'Crea una nuova classe ScaleConverter basata suuno one-row-datatable (generato cercando in dbscaling)
        'con limittype nullable, occorre controllare se é presente prima.

        Me.m_Type = 1
        Me.m_LimitType = 0
        Me.m_LimitMode = 0
        Me.m_RangeCorrectionMode = 0
        Me.m_EquiSpacedBPCount = 0

        Me.m_G1 = 1
        Me.m_O1 = 0
        Me.m_G2 = 0
        Me.m_O2 = 1

        Me.m_G3 = 1
        Me.m_O3 = 0

        ' Fields are read in order and any exception abandons the rest. Values read before the
        ' failure are kept while later ones stay at their defaults. For example, a missing "Type"
        ' column keeps G1..O3 from the row but leaves Type, limits and equi-spaced fields at their
        ' defaults.
        Try
            Me.m_G1 = Convert.ToDouble(scalingDataRow.Item("G1"))
            Me.m_O1 = Convert.ToDouble(scalingDataRow.Item("O1"))
            Me.m_G2 = Convert.ToDouble(scalingDataRow.Item("G2"))
            Me.m_O2 = Convert.ToDouble(scalingDataRow.Item("O2"))

            ' G3 and O3 columns are optional. When absent, the outer stage stays neutral (gain 1,
            ' offset 0).
            If scalingDataRow.Table.Columns.Contains("G3") Then
                Me.m_G3 = Convert.ToDouble(scalingDataRow.Item("G3"))
            Else
                Me.m_G3 = 1
            End If

            If scalingDataRow.Table.Columns.Contains("O3") Then
                m_O3 = Convert.ToDouble(scalingDataRow.Item("O3"))
            Else
                m_O3 = 0
            End If

            Me.m_Type = Convert.ToInt32(scalingDataRow.Item("Type"))
            ' LimitType goes through a string and TryParse so that a DBNull or non-numeric cell
            ' does not throw. On failure TryParse stores 0, so the field ends up 0 rather than
            ' keeping an earlier value.
            Integer.TryParse(Convert.ToString(scalingDataRow.Item("LimitType")), Me.m_LimitType)
            Me.m_LimitMode = Convert.ToInt32(scalingDataRow.Item("LimitMode"))
            Me.m_RangeCorrectionMode = Convert.ToInt32(scalingDataRow.Item("RangeCorrectionModeForEquiSpacedBP"))
            Me.m_EquiSpacedBPCount = Convert.ToInt32(scalingDataRow.Item("EquiSpacedBPCount"))
        Catch
            ' Mi assicuro per lo meno la identità e non lancio eccezioni 
        End Try
    End Sub

#End Region

    'Funzioni connesse alla conversione BIN -> ING ORIGINALE
    'Con overload per differenziare byte de float stringa x.bin.Nome (questa volta)
    Public Function BintoingDouble_X(ByVal valorebin_positivo As ULong, ByVal Nbyte As Integer, ByVal signed As Boolean) As Double

        ' Only widths up to 4 bytes are handled. Wider requests return 0 without converting.
        If Nbyte > 4 Then
            'eg se hax.bin.antwortlen diventa maggiore di 4 e gli passo 8 mi sballo
            BintoingDouble_X = 0
            Exit Function
        End If

        Dim valorebin As Double = valorebin_positivo
        ' Two's-complement reinterpretation when signed. With Nbyte = 2 the threshold is 65536/2 -
        ' 1 = 32767, so raw 65535 becomes 65535 - 65536 = -1. Raw 32767 stays positive.
        If signed AndAlso valorebin > (256 ^ Nbyte) / 2 - 1 Then
            valorebin -= 256 ^ Nbyte
        End If

        ' With identity coefficients the signed or unsigned raw value is returned as is, skipping
        ' the division.
        If Me.IsIdentity() Then
            BintoingDouble_X = valorebin
            Exit Function
        End If

        Dim divisorexDiscOfunz As Double = valorebin * m_G2 + m_O2

        ' A zero denominator returns an infinity whose sign follows the numerator. A zero
        ' numerator counts as positive, since Math.Sign of 0 is 0, which satisfies >= 0.
        If divisorexDiscOfunz = 0 Then
            If Math.Sign(valorebin * m_G1 + m_O1) >= 0 Then
                BintoingDouble_X = Double.PositiveInfinity
            Else
                BintoingDouble_X = Double.NegativeInfinity
            End If
            Exit Function
        End If

        ' Worked example with G1 = 2, O1 = 10, G2 = 0, O2 = 1, G3 = 1, O3 = 0: raw 5 gives (5*2 +
        ' 10) / (5*0 + 1) = 20.
        BintoingDouble_X = ((valorebin * m_G1 + m_O1) / divisorexDiscOfunz) * m_G3 + m_O3
    End Function

    ''' <summary>
    ''' This is the wide counterpart of BintoingDouble_X, taking raw codes up to 8 bytes as a
    ''' BigInteger. The signed reinterpretation is done exactly in BigInteger. The transform itself
    ''' is evaluated in Double, and the result is converted to Decimal.
    ''' </summary>
    Public Function BintoingDecimal_X(ByVal valorebin_positivo As BigInteger, ByVal Nbyte As Integer, ByVal signed As Boolean) As Decimal
        'attenzione, a seconda di come verrà usata questa funzione, eventualmente gestire l'overflow che gli operatori qui sotto sollevano
        If Nbyte > 8 Then
            BintoingDecimal_X = Nothing 'eg se hax.bin.antwortlen diventa maggiore di 8 e gli passo 16 mi sballo
            Exit Function
        End If

        Dim valorebin As BigInteger = valorebin_positivo
        ' 256^Nbyte is the count of distinct codes; for example, Nbyte = 8 gives 2^64. BigInteger
        ' keeps this exact where Double or ULong could not hold it.
        Dim MaxBinAssoluto = BigInteger.Pow(256, Nbyte)

        If signed AndAlso valorebin > MaxBinAssoluto / 2 - 1 Then
            valorebin -= MaxBinAssoluto
        End If

        Dim valoreDecimal As Decimal = valorebin

        If Me.IsIdentity() Then
            BintoingDecimal_X = valoreDecimal
            Exit Function
        End If
        ' The denominator is computed in Double and stored as Decimal. Its comparison with 0 below
        ' therefore uses the Decimal value.
        Dim divisorexDiscOfunz As Decimal = CType(valoreDecimal, Double) * m_G2 + m_O2

        ' Unlike the Double overloads, a zero denominator yields 0 here rather than an infinity,
        ' since Decimal has no infinity.
        If divisorexDiscOfunz = 0 Then
            Dim Segno = Math.Sign((CType(valoreDecimal, Double) * m_G1 + m_O1))
            BintoingDecimal_X = 0
            Exit Function
        End If

        Dim NumeratorePerDiv As Double = (CType(valoreDecimal, Double) * m_G1 + m_O1)
        Dim DenominatorePerDiv As Double = divisorexDiscOfunz

        ' The quotient and the outer stage are computed in Double. A result beyond Decimal's range
        ' makes the conversion to the Decimal return type throw.
        BintoingDecimal_X = (NumeratorePerDiv / DenominatorePerDiv) * m_G3 + m_O3

    End Function


    ''' <summary>
    ''' Same as BintoingDouble_X, except the field size is given as the number of codes (for example
    ''' 65536 for 16 bits) instead of a byte count. This makes fields whose code count is not a
    ''' power of 256 possible.
    ''' </summary>
    Public Function Bintoing_X_Absolute(ByVal valorebin_positivo As ULong, ByVal MaxBinAssoluto As ULong, ByVal Signed As Boolean) As Double

        ' 4294967296 is 2^32, the same 4-byte ceiling as BintoingDouble_X. Larger counts return 0.
        If MaxBinAssoluto > 4294967296 Then
            'eg se hax.bin.antwortlen diventa maggiore di 4 e gli passo 8 mi sballo
            Bintoing_X_Absolute = Nothing
            Exit Function
        End If

        Dim valorebin As Double = valorebin_positivo
        ' For example, with MaxBinAssoluto = 1024 the threshold is 511, so raw 1000 becomes 1000 -
        ' 1024 = -24.
        If Signed AndAlso valorebin > MaxBinAssoluto / 2 - 1 Then
            valorebin -= MaxBinAssoluto
        End If
        If Me.IsIdentity() Then
            Bintoing_X_Absolute = valorebin
            Exit Function
        End If

        'attenzione, a seconda di come verrà usata questa funzione, eventualmente gestire l'overflow che gli operatori qui sotto sollevano
        Dim divisorexDiscOfunz As Double = valorebin * m_G2 + m_O2

        If divisorexDiscOfunz = 0 Then
            If Math.Sign(valorebin * m_G1 + m_O1) >= 0 Then
                Bintoing_X_Absolute = Double.PositiveInfinity
            Else
                Bintoing_X_Absolute = Double.NegativeInfinity
            End If
            Exit Function
        End If

        Bintoing_X_Absolute = ((valorebin * m_G1 + m_O1) / divisorexDiscOfunz) * m_G3 + m_O3
    End Function

    ''' <summary>
    ''' Bit-field variant where QBit is the width in bits. It has no identity shortcut, but identity
    ''' coefficients still return the value unchanged through the general formula.
    ''' </summary>
    Public Function Bintoing_edit_bit(ByVal valorebin As UInt32, ByVal QBit As Byte, ByVal Signed As Boolean) As Double
        Dim valorebinLong As Long = valorebin
        ' A 1-bit field is never treated as signed. For wider fields, QBit = 4 gives 16 values
        ' with a positive maximum of 7, so raw 12 becomes 12 - 16 = -4.
        If QBit > 1 Then
            If Signed Then
                Dim Nvalori As UInt32 = Math.Pow(2, QBit)
                Dim ValoreMassimoImmaginarioBins As UInt32 = Nvalori / 2 - 1
                If valorebinLong > ValoreMassimoImmaginarioBins Then
                    valorebinLong -= Nvalori
                End If
            End If
        End If
        Const ValoreStandardNonSegnato As Integer = 255

        ' A zero denominator does not produce an infinity here. It substitutes 255 times the sign
        ' of the numerator, then applies G3/O3. With G3 = 1, O3 = 0 and a positive numerator, the
        ' result is 255.
        If valorebinLong * m_G2 + m_O2 = 0 Then
            Return ValoreStandardNonSegnato * Math.Sign(valorebinLong * m_G1 + m_O1) * m_G3 + m_O3
        Else
            Return (valorebinLong * m_G1 + m_O1) / (valorebinLong * m_G2 + m_O2) * m_G3 + m_O3
        End If
    End Function

    ''' <summary>
    ''' Applies the forward transform to an already-decoded floating-point value. Infinite and NaN
    ''' inputs are returned untouched so they are not fed into the formula.
    ''' </summary>
    Public Function IngOrigToScaledIng_X_Double(ByVal valore As Double) As Double

        If Double.IsPositiveInfinity(valore) Or Double.IsNegativeInfinity(valore) Or Double.IsNaN(valore) Then
            Return valore
        End If

        If Me.IsIdentity() Then
            Return valore
        End If

        Dim divisorexDiscOfunz As Double = valore * m_G2 + m_O2

        ' Nothing compared with a Double is 0, so this is the zero-denominator case. It returns
        ' the largest or smallest finite Double instead of an infinity.
        If divisorexDiscOfunz = Nothing Then
            If Math.Sign(valore * m_G1 + m_O1) >= 0 Then
                Return (Double.MaxValue)
            Else
                Return (Double.MinValue)
            End If
        End If

        IngOrigToScaledIng_X_Double = ((valore * m_G1 + m_O1) / divisorexDiscOfunz) * m_G3 + m_O3

    End Function

    ''' <summary>
    ''' Single counterpart of the Double version. The arithmetic runs in Double, and only the final
    ''' result is narrowed with CSng. A zero denominator returns Single.MaxValue or Single.MinValue.
    ''' </summary>
    Public Function IngOrigToScaledIng_X_Single(ByVal valore As Single) As Single

        If Single.IsPositiveInfinity(valore) Or Single.IsNegativeInfinity(valore) Or Single.IsNaN(valore) Then
            Return valore
        End If

        If Me.IsIdentity() Then
            Return valore
        End If

        Dim divisorexDiscOfunz As Double = valore * m_G2 + m_O2

        If divisorexDiscOfunz = 0 Then
            If Math.Sign(valore * m_G1 + m_O1) >= 0 Then
                Return (Single.MaxValue)
            Else
                Return (Single.MinValue)
            End If
        End If

        Return CSng(((valore * m_G1 + m_O1) / divisorexDiscOfunz) * m_G3 + m_O3)

    End Function

    ''' <summary>
    ''' Inverse transform to a raw code returned as a plain signed Long, with no two's-complement
    ''' wrapping. For Nbyte = 1 and signed, the range is -128..127. Unsigned gives 0..255. Widths
    ''' above 4 return 0.
    ''' </summary>
    Public Function Ingtobin_X_Segnato(ByVal valoreing As Double, ByVal nbyte As Integer, ByVal signed As Boolean, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As Long
        If nbyte > 4 Then Return Nothing

        ' With Nbyte = 2 and signed, min = -32768 and max = 32767. Unsigned, min = 0 and max =
        ' 65535.
        Dim min As Long = 0
        Dim max As Long = 256 ^ nbyte - 1
        If signed Then
            min = -CLng(256 ^ nbyte / 2)
            max = -min - 1
        End If

        ' The flag is reset on every call, so it reflects only this conversion. Callers passing a
        ' variable ByRef see True whenever the result was forced into range.
        RicondottoForzatamenteNeiLimiti = False
        If Not Me.IsIdentity() Then
            ' This is the inverse's denominator (G1 - u*G2), checked before dividing. When it is 0
            ' the engineering value lies on the transform's asymptote, and the largest code is
            ' returned with the flag set.
            Dim divisore As Double = (m_G1 - ((valoreing - m_O3) / m_G3) * m_G2)

            If divisore = 0 Then
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End If

            Try
                ' This step removes the outer stage (u = (eng - O3) / G3). The next line solves u
                ' = (raw*G1 + O1) / (raw*G2 + O2) for raw. Example with G1 = 2, O1 = 10, G2 = 0,
                ' O2 = 1: eng 20 gives (20*1 - 10) / (2 - 0) = 5.
                valoreing = (valoreing - m_O3) / m_G3
                valoreing = (valoreing * m_O2 - m_O1) / (m_G1 - valoreing * m_G2)

            Catch ex As Exception
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End Try
        End If

        ' When signed, this upper bound equals max, so it clamps the same values as the max check
        ' that follows.
        If signed AndAlso valoreing > 256 ^ nbyte / 2 - 1 Then
            valoreing = (256 ^ nbyte / 2 - 1)
            RicondottoForzatamenteNeiLimiti = True
        End If

        If valoreing < min Then
            valoreing = min
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valoreing > max Then
            valoreing = max
            RicondottoForzatamenteNeiLimiti = True
        End If

        ' Assigning the Double to Long rounds to the nearest integer. If the conversion throws,
        ' the caught exception leaves 0 as the result.
        Dim scaled As Long = Nothing
        Try
            scaled = valoreing
        Catch ex As Exception
        End Try

        Return scaled
    End Function

    ''' <summary>
    ''' Like Ingtobin_X for Double, but the field size is a code count. Signed results come back as
    ''' their two's-complement unsigned pattern within 0..MaxBinAssoluto-1.
    ''' </summary>
    Public Function Ingtobin_X_Absolute(ByVal valoreing As Double, ByVal signed As Boolean, ByVal MaxBinAssoluto As ULong, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As ULong
        If MaxBinAssoluto > 4294967296 Then Return Nothing

        Dim max As ULong = MaxBinAssoluto - 1
        RicondottoForzatamenteNeiLimiti = False

        If Not Me.IsIdentity() Then
            Dim divisore As Double = (m_G1 - ((valoreing - m_O3) / m_G3) * m_G2)

            If divisore = 0 Then
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End If

            Try
                valoreing = (valoreing - m_O3) / m_G3
                valoreing = (valoreing * m_O2 - m_O1) / (m_G1 - valoreing * m_G2)
            Catch ex As Exception
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End Try
        End If

        ' Signed values are first clamped to -(N/2)..N/2-1. Negatives then wrap by adding N. For
        ' example, with N = 1024, -24 becomes 1000, matching the decoding in Bintoing_X_Absolute.
        If signed Then
            If valoreing > MaxBinAssoluto / 2 - 1 Then
                valoreing = MaxBinAssoluto / 2 - 1
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valoreing < -(MaxBinAssoluto / 2) Then
                valoreing = -(MaxBinAssoluto / 2)
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valoreing < 0 Then
                valoreing += MaxBinAssoluto
            End If
        End If

        If valoreing < 0 Then
            valoreing = 0
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valoreing > max Then
            valoreing = max
            RicondottoForzatamenteNeiLimiti = True
        End If

        Dim scaled As ULong = Nothing
        Try
            scaled = valoreing
        Catch ex As Exception
        End Try

        Return scaled
    End Function

    ''' <summary>
    ''' Inverts the transform on floating-point values without any code-range limits. The only
    ''' bounds are the finite Double range.
    ''' </summary>
    Public Function IngToIng_Scaled_to_Orig_X_Double(ByVal valoreing As Double, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As Double

        Dim ValoreMassimoPossibileIngOrig As Double = Double.MaxValue
        Dim ValoreMinimoPossibileIngOrig As Double = Double.MinValue

        'ottimizzazione dell'identita
        If Not Me.IsIdentity() Then
            Dim divisore As Double = (m_G1 - ((valoreing - m_O3) / m_G3) * m_G2)

            If divisore = 0 Then
                ' The sign of the inverse numerator (u*O2 - O1) decides which end of the range is
                ' returned. A zero numerator falls into the negative branch and returns
                ' Double.MinValue.
                Dim SensoInfinito As Double = ((valoreing - m_O3) / m_G3) * m_O2 - m_O1
                If SensoInfinito > 0 Then '= infinito positivo
                    IngToIng_Scaled_to_Orig_X_Double = ValoreMassimoPossibileIngOrig
                Else '= infinito negativo
                    IngToIng_Scaled_to_Orig_X_Double = ValoreMinimoPossibileIngOrig
                End If
                RicondottoForzatamenteNeiLimiti = True
                Exit Function
            End If
            Try
                valoreing = (valoreing - m_O3) / m_G3
                valoreing = (valoreing * m_O2 - m_O1) / (m_G1 - valoreing * m_G2)
            Catch
                'div per 0 => infinity
                RicondottoForzatamenteNeiLimiti = True
                Return ValoreMassimoPossibileIngOrig
            End Try
        End If

        ' An infinite quotient exceeds MaxValue or MinValue, so it is clamped to the finite
        ' extreme and flagged. A NaN fails both comparisons and is returned unflagged.
        If valoreing > ValoreMassimoPossibileIngOrig Then
            valoreing = ValoreMassimoPossibileIngOrig
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valoreing < ValoreMinimoPossibileIngOrig Then
            valoreing = ValoreMinimoPossibileIngOrig
            RicondottoForzatamenteNeiLimiti = True
        End If

        Return valoreing
    End Function
    ''' <summary>
    ''' Same inverse as the Double version, with Single limits. Intermediate results are computed in
    ''' Double and stored back into the Single parameter, then compared against the Single range.
    ''' </summary>
    Public Function IngToIng_Scaled_to_Orig_X_Single(ByVal valoreing As Single, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As Single

        Dim ValoreMassimoPossibileIngOrig As Single = Single.MaxValue
        Dim ValoreMinimoPossibileIngOrig As Single = Single.MinValue
        Dim risultato As Single
        'ottimizzazione dell'identita
        If Not IsIdentity() Then
            Dim divisore As Double = (m_G1 - ((valoreing - m_O3) / m_G3) * m_G2)

            If divisore = 0 Then
                Dim SensoInfinito As Double = ((valoreing - m_O3) / m_G3) * m_O2 - m_O1
                If SensoInfinito > 0 Then '= infinito positivo
                    risultato = ValoreMassimoPossibileIngOrig
                Else '= infinito negativo
                    risultato = ValoreMinimoPossibileIngOrig
                End If
                RicondottoForzatamenteNeiLimiti = True
                Return risultato
            End If

            Try
                ' Example with G1 = 0.5 and all others at identity: u = 10.3 gives (10.3*1 - 0) /
                ' (0.5 - 0) = 20.6, stored as Single.
                valoreing = (valoreing - m_O3) / m_G3
                valoreing = (valoreing * m_O2 - m_O1) / (m_G1 - valoreing * m_G2)
            Catch
                'div per 0 => infinity
                valoreing = ValoreMassimoPossibileIngOrig
                RicondottoForzatamenteNeiLimiti = True
                Return valoreing
            End Try
        End If

        If valoreing > ValoreMassimoPossibileIngOrig Then
            valoreing = ValoreMassimoPossibileIngOrig
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valoreing < ValoreMinimoPossibileIngOrig Then
            valoreing = ValoreMinimoPossibileIngOrig
            RicondottoForzatamenteNeiLimiti = True
        End If


        Return valoreing
    End Function

    ''' <summary>
    ''' Inverse transform to a raw code of up to 4 bytes, returned as an unsigned pattern. Signed
    ''' values are wrapped to two's complement, so the output matches what BintoingDouble_X decodes.
    ''' The ByRef flag reports any clamping.
    ''' </summary>
    Public Function Ingtobin_X(ByVal valoreing As Double, ByVal Nbyte As Integer, ByVal Signed As Boolean, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As ULong
        If Nbyte > 4 Then Return Nothing
        ' 256^Nbyte - 1 is the all-ones code, for example 255 for one byte and 4294967295 for
        ' four. It is also the value returned when the inverse has no solution.
        Dim max As ULong = 256 ^ Nbyte - 1

        RicondottoForzatamenteNeiLimiti = False
        If Not Me.IsIdentity() Then
            Dim divisore As Double = (G1 - ((valoreing - m_O3) / m_G3) * G2)

            If divisore = 0 Then
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End If

            Try
                valoreing = (valoreing - m_O3) / m_G3
                valoreing = (valoreing * m_O2 - m_O1) / (m_G1 - valoreing * m_G2)
            Catch ex As Exception
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End Try
        End If

        ' Signed clamp to -(256^n/2)..256^n/2-1, followed by the two's-complement wrap. With Nbyte
        ' = 1, -56 becomes -56 + 256 = 200, which BintoingDouble_X decodes back to -56.
        If Signed Then
            If valoreing > 256 ^ Nbyte / 2 - 1 Then
                valoreing = (256 ^ Nbyte / 2 - 1)
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valoreing < -(256 ^ Nbyte / 2) Then
                valoreing = -(256 ^ Nbyte / 2)
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valoreing < 0 Then
                valoreing += 256 ^ Nbyte
            End If
        End If

        If valoreing < 0 Then
            valoreing = 0
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valoreing > max Then
            valoreing = max
            RicondottoForzatamenteNeiLimiti = True
        End If

        Dim scaled As ULong = Nothing
        ' A NaN passes every comparison above unchanged, so it is excluded here and yields 0.
        ' Other values are rounded to the nearest integer when assigned to ULong.
        If Not Double.IsNaN(valoreing) Then
            Try
                scaled = valoreing
            Catch ex As Exception
            End Try
        End If

        Return scaled
    End Function


    ''' <summary>
    ''' Decimal/BigInteger overload covering widths up to 8 bytes. The transform itself still runs
    ''' in Double, and only the range checks and two's-complement wrap are exact in BigInteger.
    ''' </summary>
    Public Function Ingtobin_X(ByVal valoreing As Decimal, ByVal Nbyte As Integer, ByVal Signed As Boolean, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As BigInteger
        If Nbyte > 8 Then Return Nothing

        Dim MaxBinAssoluto = BigInteger.Pow(256, Nbyte)
        Dim max As BigInteger = MaxBinAssoluto - 1

        RicondottoForzatamenteNeiLimiti = False
        Dim ValoreIngNoLimitiInBin As BigInteger
        ' The identity path converts the Decimal to BigInteger directly. The general path stores
        ' the Double result as Decimal first, and both then go through the same BigInteger
        ' conversion at the end of this block.
        If Me.IsIdentity() Then
            ValoreIngNoLimitiInBin = CType(valoreing, BigInteger)
        Else
            Dim divisore As Double = (G1 - ((CType(valoreing, Double) - m_O3) / m_G3) * G2)

            If divisore = 0 Then
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End If

            Dim valoreingValoreNonArrotondato As Decimal


            Try
                valoreingValoreNonArrotondato = (CType(valoreing, Double) - m_O3) / m_G3

                valoreingValoreNonArrotondato = CType((CType(valoreingValoreNonArrotondato, Double) * m_O2 - m_O1) / (m_G1 - CType(valoreingValoreNonArrotondato, Double) * m_G2), Decimal)
            Catch ex As Exception
                RicondottoForzatamenteNeiLimiti = True
                Return max
            End Try
            ValoreIngNoLimitiInBin = valoreingValoreNonArrotondato
        End If


        If Signed Then
            ' BigInteger division is integral, so for Nbyte = 2 the bounds are exactly -32768 and
            ' 32767. Negatives then gain 65536, so -1 becomes 65535.
            If ValoreIngNoLimitiInBin > MaxBinAssoluto / 2 - 1 Then
                ValoreIngNoLimitiInBin = MaxBinAssoluto / 2 - 1
                RicondottoForzatamenteNeiLimiti = True
            End If
            If ValoreIngNoLimitiInBin < -(MaxBinAssoluto / 2) Then
                ValoreIngNoLimitiInBin = -(MaxBinAssoluto / 2)
                RicondottoForzatamenteNeiLimiti = True
            End If
            If ValoreIngNoLimitiInBin < 0 Then

                ValoreIngNoLimitiInBin += MaxBinAssoluto
            End If
        End If

        If ValoreIngNoLimitiInBin < 0 Then
            ValoreIngNoLimitiInBin = 0
            RicondottoForzatamenteNeiLimiti = True
        ElseIf ValoreIngNoLimitiInBin > max Then
            ValoreIngNoLimitiInBin = max
            RicondottoForzatamenteNeiLimiti = True
        End If

        Dim scaled As BigInteger = Nothing
        Try
            scaled = ValoreIngNoLimitiInBin
        Catch ex As Exception
        End Try

        Return scaled
    End Function

    ''' <summary>
    ''' Inverse for bit fields of width QBit, returned as a Byte. Nvalori is the all-ones code
    ''' (2^QBit - 1), so QBit must keep it within a Byte.
    ''' </summary>
    Public Function Ingtobin_edit_bit(ByVal ValoreIng As Double, ByVal QBit As Byte, ByVal Signed As Boolean) As Byte
        Dim valoreingValoreNonArrotondato As Double
        Dim valoreIngArrotondatoInBin As Integer

        ' For example, QBit = 4 gives 15. QBit = 0 would give 0 and is raised to 1 on the next
        ' line.
        Dim Nvalori As Byte = (2 ^ QBit) - 1
        If Nvalori = 0 Then Nvalori = 1 'min no negative 0

        ' When the inverse denominator is 0, the result is 0 rather than the maximum used by the
        ' byte-oriented overloads.
        If G1 - ((ValoreIng - m_O3) / m_G3) * G2 = 0 Then
            valoreIngArrotondatoInBin = Nothing
        Else
            valoreingValoreNonArrotondato = (ValoreIng - m_O3) / m_G3
            valoreingValoreNonArrotondato = (valoreingValoreNonArrotondato * m_O2 - m_O1) / (m_G1 - valoreingValoreNonArrotondato * m_G2)
            If valoreingValoreNonArrotondato >= 0 And valoreingValoreNonArrotondato <= Nvalori Then
                ' Assigning a Double to Integer rounds to nearest with ties to even. Out-of-range
                ' results are forced to 0 (signed fields: to the signed minimum) or to Nvalori.
                valoreIngArrotondatoInBin = valoreingValoreNonArrotondato
            ElseIf valoreingValoreNonArrotondato < 0 Then
                ' For signed fields wider than 1 bit, negatives are floored at the signed minimum.
                ' With QBit = 4 that is -(15+1)/2 = -8, so -3 stays -3 and -10 becomes -8.
                ' Unsigned or 1-bit fields map negatives to 0.
                If Signed And QBit > 1 Then valoreIngArrotondatoInBin = Math.Max(valoreingValoreNonArrotondato, -(Nvalori + 1) / 2) Else valoreIngArrotondatoInBin = Nothing
            Else
                valoreIngArrotondatoInBin = Nvalori
            End If
        End If

        ' Negative signed results are wrapped by adding 2^QBit. For example, with QBit = 4, -3
        ' becomes 13.
        If QBit > 1 Then
            If Signed Then
                'modalita bin segnato
                If valoreIngArrotondatoInBin < Nothing Then
                    valoreIngArrotondatoInBin = valoreIngArrotondatoInBin + (Nvalori + 1) 'eg: -1 + 256  =  255
                End If
            Else
                'modalita bin no segnato
            End If
        End If

        ' Final clamp into 0..Nvalori. Nothing compared with an Integer is 0.
        If valoreIngArrotondatoInBin > Nvalori Then valoreIngArrotondatoInBin = Nvalori
        If valoreIngArrotondatoInBin < Nothing Then valoreIngArrotondatoInBin = Nothing

        Return valoreIngArrotondatoInBin
    End Function

    'funzione generale
    Public Function GetRealValueReallignedToPossibleValueIfNecessary(ByVal valing As Double, ByVal nbyte As Integer, ByVal signed As Boolean, ByVal [float] As Boolean, ByRef ecuValue As Object) As Double

        ' Snaps an engineering value onto the nearest value the raw field can represent, returning
        ' both the raw value (through ecuValue) and its decoded engineering value. Floats with
        ' nbyte = 8 use the Double path, and any other float width uses the Single path.
        If [float] Then
            If nbyte = 8 Then
                ecuValue = IngToIng_Scaled_to_Orig_X_Double(valing)
                Return IngOrigToScaledIng_X_Double(ecuValue)
            Else
                ecuValue = IngToIng_Scaled_to_Orig_X_Single(CType(valing, Single))
                Return IngOrigToScaledIng_X_Single(ecuValue)
            End If
        End If

        ' Integer fields go through a code and back. With G1 = 0.5, one unsigned byte and input
        ' 10.3, the code is 20.6 rounded to 21, and the returned value is 21*0.5 = 10.5.
        ecuValue = Ingtobin_X(valing, nbyte, signed)
        Return BintoingDouble_X(ecuValue, nbyte, signed)

    End Function

#Region "Funzioni non da livellatore ostili all'immissione delle unita di misura"
    ''' <summary>
    ''' Builds a text form of the coefficients. Each one is formatted by the imported helper with 3
    ''' and "." as arguments, with the separator between them. This produces the four rational
    ''' coefficients, then the outer pair when it applies, then the signedness text.
    ''' </summary>
    Public Function Show(ByVal signedstring As String, Optional ByVal separator As String = ",") As String
        Dim ris As String = NUM_to_STRINGA_decimali_significativi(m_G1, 3, ".") + separator +
            NUM_to_STRINGA_decimali_significativi(m_O1, 3, ".") + separator +
            NUM_to_STRINGA_decimali_significativi(m_G2, 3, ".") + separator +
            NUM_to_STRINGA_decimali_significativi(m_O2, 3, ".")

        ' The outer pair is shown when G3 differs from 1 or O3 differs from 0.
        If m_G3 <> 1 Or m_O3 <> 0 Then
            ris += "  " + NUM_to_STRINGA_decimali_significativi(m_G3, 3, ".") + separator +
                NUM_to_STRINGA_decimali_significativi(m_O3, 3, ".")
        End If

        ' The signedness text is appended after two spaces only when non-empty, so an empty
        ' argument leaves just the coefficients.
        If signedstring <> "" Then ris += "  " + signedstring

        Return ris
    End Function

    ''' <summary>
    ''' Uses exact equality with no tolerance, so a coefficient such as 0.9999999 disables the
    ''' shortcut even though IsEqual would match it to an identity converter.
    ''' </summary>
    Public Function IsIdentity() As Boolean
        If m_G1 = 1 And m_O1 = 0 And m_G2 = 0 And m_O2 = 1 And m_G3 = 1 And m_O3 = 0 Then
            Return True
        End If
        Return False
    End Function
#End Region

End Class
