''' <summary>
''' Holds the shared description of one variable row: name, unit, address, byte count, edit limits,
''' formula text and display format. It also has a protected cache of absolute limits (MinAbs,
''' MaxAbs, MinMaxAbsFlag) that derived classes fill once and reuse. Derived Reset methods call
''' BaseReset. That sets a chosen group of fields back to defaults and leaves Isteresi,
''' TMP_PRO_DES_ParaDes0, ZN1, ZN2, XD1 and XD2 as they were. Clone gives a shallow copy, and the
''' Dispose pair only records that disposal happened.
''' </summary>
Public Class RigaClass
    Implements ICloneable
    Implements IDisposable

    Protected disposed As Boolean = False
    Public Enum IsteresiEnum As Integer
        Assente = 1
        Presente = 2
    End Enum
    Public Isteresi As Int32

    Public Assoluto As Boolean
    Public VarName As String
    Public Unita As String
    Public TMP_PRO_DES_ParaDes0 As Int32
    Public MinEdit As Double
    Public MaxEdit As Double
    Public ZN1 As Double
    Public ZN2 As Double
    Public XD1 As Double
    Public XD2 As Double
    Public MinMaxEditflag As Boolean
    Protected MinAbs As Double
    Protected MaxAbs As Double
    Protected MinMaxAbsFlag As Boolean
    Public ReferenceChannelStatTabOFactoryName As String
    Public ReferenceChannel_DisplayIdentifier As String
    Public Fulladdress As ULong
    Public NByte As Int32
    Public cpversion As Byte
    Public indice_correlato As Int32

    Public dtbcomp2 As Boolean
    Public dtbFloat As Boolean
    Public Format As String
    Public dtbFormula As String
    Public dtbFormulaInversa As String
    Public RangeCorrectionModeForEquiSpacedBPInRow As Double
    Public Tipo_di_aggancio_al_limite As Int16


    Protected Sub BaseReset()
        Assoluto = False
        VarName = ""
        Unita = ""
        ReferenceChannelStatTabOFactoryName = ""
        ReferenceChannel_DisplayIdentifier = ""
        MinEdit = 0
        MaxEdit = 0
        MinMaxEditflag = False
        MinAbs = 0
        MaxAbs = 0
        ' Clearing the flag makes the next limit calculation in a derived class recompute the
        ' absolute range instead of reusing the cache.
        MinMaxAbsFlag = False
        ReferenceChannelStatTabOFactoryName = ""
        Fulladdress = 0
        NByte = 0
        cpversion = 0
        indice_correlato = 0
        dtbcomp2 = False
        dtbFloat = False
        dtbFormula = ""
        dtbFormulaInversa = ""
        ' Shows at least one integer digit and up to three decimals, so 2.5 shows as "2.5" and
        ' 0.12345 as "0.123".
        Me.Format = "#0.###"
        RangeCorrectionModeForEquiSpacedBPInRow = 0
        Tipo_di_aggancio_al_limite = 0
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies field values and object references as they are, including the cached
    ''' absolute limits and their flag.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function

    Public Sub New()
        MyBase.New()
        disposed = False
    End Sub

    ''' <summary>
    ''' There are no resources to release here. The method only records that disposal happened, and
    ''' the call from Dispose() marks the object disposed.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then

            End If

        End If
        disposed = True
    End Sub


    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
