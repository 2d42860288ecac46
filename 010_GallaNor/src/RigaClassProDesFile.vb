''' <summary>
''' Row read from a ProDes file, with its scaling given by the four coefficients ParaDes1 to
''' ParaDes4. Each limit calculation builds a fresh ScaleConverter from them, with the remaining
''' constructor arguments fixed at 1, 0, 1, 0, 0. RigaMinMaxIngCalcolato works out the absolute
''' engineering range once and caches it in the base fields. Riduci_i_limiti then uses that range to
''' set MinEdit and MaxEdit.
''' </summary>
Public Class RigaClassProDesFile
    Inherits RigaClass
    Implements ICloneable

    Public ParaDes1 As Double
    Public ParaDes2 As Double
    Public ParaDes3 As Double
    Public ParaDes4 As Double

    Public Sub New()
        MyBase.New()
        Reset()
    End Sub

    Public Sub Reset()
        BaseReset()
        ParaDes1 = 0.0#
        ParaDes2 = 0.0#
        ParaDes3 = 0.0#
        ParaDes4 = 0.0#
    End Sub

    Public Overrides Function Clone() As Object
        Dim myclone As RigaClassProDesFile

        ' The new members are all Doubles, so the shallow copy is a complete one for this class.
        myclone = MemberwiseClone()
        Return (myclone)
    End Function

    Public Sub Riduci_i_limiti(BytesSingolaVar As Byte, lunghezzainbytes As ByteBitClass, Signed As Boolean, Floatvalue As Boolean)
        Dim Minimo As Double, Massimo As Double
        Dim mine As Double
        Dim maxe As Double

        RigaMinMaxIngCalcolato(BytesSingolaVar, lunghezzainbytes, Signed, Floatvalue, Minimo, Massimo)

        ' When edit limits were set, each one goes through Ingtobin_X and back through
        ' BintoingDouble_X before being clamped into the absolute range. For example, with a range
        ' of -40 to 215, a converted MinEdit of -100 becomes -40. Without edit limits, the full
        ' range is used.
        If MinMaxEditflag = True Then
            Dim sc As ScaleConverter

            sc = New ScaleConverter(Me.ParaDes1, ParaDes2, ParaDes3, ParaDes4, 1, 0, 1, 0, 0)
            mine = sc.BintoingDouble_X(sc.Ingtobin_X(MinEdit, BytesSingolaVar, Signed), BytesSingolaVar, Signed)
            maxe = sc.BintoingDouble_X(sc.Ingtobin_X(MaxEdit, BytesSingolaVar, Signed), BytesSingolaVar, Signed)
            MinEdit = mine
            MaxEdit = maxe
            If Minimo > MinEdit Then MinEdit = Minimo
            If Massimo < MaxEdit Then MaxEdit = Massimo
        Else
            MinEdit = Minimo
            MaxEdit = Massimo
        End If
    End Sub

    Public Sub RigaMinMaxIngCalcolato(BytesSingolaVar As Byte, lunghezza As ByteBitClass, Signed As Boolean, Floatvalue As Boolean, ByRef Minimo As Double, ByRef Massimo As Double)

        ' Only the first call computes. Later calls return the cached range even with different
        ' arguments, until Reset clears MinMaxAbsFlag.
        If MinMaxAbsFlag = False Then
            Dim sc As ScaleConverter

            sc = New ScaleConverter(Me.ParaDes1, ParaDes2, ParaDes3, ParaDes4, 1, 0, 1, 0, 0)
            EvneZa.MinMaxIngCalcolato(sc, BytesSingolaVar, lunghezza.QBit, Signed, Floatvalue, Minimo, Massimo)
            MinAbs = Minimo
            MaxAbs = Massimo
            MinMaxAbsFlag = True
        Else
            Minimo = MinAbs
            Massimo = MaxAbs
        End If
    End Sub
End Class
