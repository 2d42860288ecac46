' Holds three scaling id strings, one for the object itself, exposed as Var_scalingid, and one
' each for BRK1 and BRK2, plus an Exists flag. Each Friend setter stores its id unchanged, so
' nothing here checks that an id is non-empty or refers to a defined scaling.
Option Strict On
Public Class SCALINGS_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Each id starts as an empty string rather than Nothing, and is exposed under the Var_, Brk1_
    ''' and Brk2_ property names.
    ''' </summary>
    Private sObjType_scalingid As String = ""
    Private sBRK1_scalingid As String = ""
    Private sBRK2_scalingid As String = ""
#End Region ' Fields
#Region "Properties"
    Public Property Exists() As Boolean
        Get
            Return Me.bExists
        End Get
        Friend Set(ByVal bExists As Boolean)
            Me.bExists = bExists
        End Set
    End Property
    Public Property Var_scalingid() As String
        Get
            Return Me.sObjType_scalingid
        End Get
        Friend Set(ByVal sObjType_scalingid As String)
            Me.sObjType_scalingid = sObjType_scalingid
        End Set
    End Property
    Public Property Brk1_scalingid() As String
        Get
            Return Me.sBRK1_scalingid
        End Get
        Friend Set(ByVal sBRK1_scalingid As String)
            Me.sBRK1_scalingid = sBRK1_scalingid
        End Set
    End Property
    Public Property Brk2_scalingid() As String
        Get
            Return Me.sBRK2_scalingid
        End Get
        Friend Set(ByVal sBRK2_scalingid As String)
            Me.sBRK2_scalingid = sBRK2_scalingid
        End Set
    End Property
#End Region ' Properties

End Class
