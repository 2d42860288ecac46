''' <summary>
''' Row built from database data that carries its own converters: Scaling drives the limit
''' calculation, and DtbScaling is kept alongside it. The constructor calls Reset, which replaces
''' both converters again, so a new row starts with fresh default converters. Clone gives the copy
''' the objects returned by the two converters' own Clone methods. Riduci_i_limiti works like the
''' ProDes version but uses Scaling directly and leaves float edit limits unconverted.
''' </summary>
Public Class RigaClassFromDatabase

    Inherits RigaClass
    Implements ICloneable

    Public Scaling As ScaleConverter
    Public DtbScaling As ScaleConverter
    Public LimitType As Int32
    Public LimitMode As Int32
    Public EsponentePerDenominatoreLimitiPressione As Int32


    Public Sub New()
        MyBase.New()
        Scaling = New ScaleConverter
        Me.DtbScaling = New ScaleConverter
        Reset()
    End Sub
    Public Sub Reset()
        BaseReset()
        ' Any converter configured before Reset is discarded. BaseReset has also cleared the
        ' cached range, so it will be recomputed with the new Scaling.
        Scaling = New ScaleConverter
        Me.DtbScaling = New ScaleConverter
    End Sub


    Public Overrides Function Clone() As Object
        Dim myclone As RigaClassFromDatabase

        myclone = MemberwiseClone()
        ' MemberwiseClone alone would leave both rows pointing at the same converters, so each one
        ' is replaced with its own Clone.
        myclone.Scaling = Scaling.Clone
        myclone.DtbScaling = Me.DtbScaling.Clone
        Return (myclone)
    End Function

    Public Sub Riduci_i_limiti(BytesSingolaVar As Byte, lunghezzainbytes As ByteBitClass, Signed As Boolean, Floatvalue As Boolean)
        Dim Minimo As Double, Massimo As Double
        Dim mine As Double
        Dim maxe As Double


        RigaMinMaxIngCalcolato(BytesSingolaVar, lunghezzainbytes, Signed, Floatvalue, Minimo, Massimo)

        If MinMaxEditflag = True Then

            ' Float values skip the conversion round trip and are only clamped into the absolute
            ' range below.
            If Floatvalue = False Then
                mine = Scaling.BintoingDouble_X(Scaling.Ingtobin_X(MinEdit, BytesSingolaVar, Signed), BytesSingolaVar, Signed)
                maxe = Scaling.BintoingDouble_X(Scaling.Ingtobin_X(MaxEdit, BytesSingolaVar, Signed), BytesSingolaVar, Signed)
                MinEdit = mine
                MaxEdit = maxe
            End If

            If Minimo > MinEdit Then MinEdit = Minimo
            If Massimo < MaxEdit Then MaxEdit = Massimo
        Else
            MinEdit = Minimo
            MaxEdit = Massimo
        End If
    End Sub

    Public Sub RigaMinMaxIngCalcolato(BytesSingolaVar As Byte, lunghezza As ByteBitClass, Signed As Boolean, Floatvalue As Boolean, ByRef Minimo As Double, ByRef Massimo As Double)


        ' Computed once from Scaling and then served from the cache. Changing Scaling afterwards
        ' has no effect on the range until Reset.
        If MinMaxAbsFlag = False Then

            EvneZa.MinMaxIngCalcolato(Me.Scaling, BytesSingolaVar, lunghezza.QBit, Signed, Floatvalue, Minimo, Massimo)
            MinAbs = Minimo
            MaxAbs = Massimo
            MinMaxAbsFlag = True
        Else
            Minimo = MinAbs
            Massimo = MaxAbs
        End If
    End Sub
End Class
