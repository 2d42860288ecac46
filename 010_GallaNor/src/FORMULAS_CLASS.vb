' Holds three formula id strings, one for the object's own value, exposed as Var_formulaid, and
' one each for BRK1 and BRK2, plus an Exists flag. Each Friend setter stores its text unchanged,
' and nothing here looks an id up or checks that it names an existing formula.
Option Strict On
Public Class FORMULAS_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Exposed as Var_formulaid even though the field is named sObjType_formulaid.
    ''' </summary>
    Private sObjType_formulaid As String = ""
    ''' <summary>
    ''' Every id starts as an empty string rather than Nothing.
    ''' </summary>
    Private sBRK1_formulaid As String = ""
    Private sBRK2_formulaid As String = ""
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
    Public Property Var_formulaid() As String
        Get
            Return Me.sObjType_formulaid
        End Get
        Friend Set(ByVal sObjType_formulaid As String)
            Me.sObjType_formulaid = sObjType_formulaid
        End Set
    End Property
    Public Property Brk1_formulaid() As String
        Get
            Return Me.sBRK1_formulaid
        End Get
        Friend Set(ByVal sBRK1_formulaid As String)
            Me.sBRK1_formulaid = sBRK1_formulaid
        End Set
    End Property
    Public Property Brk2_formulaid() As String
        Get
            Return Me.sBRK2_formulaid
        End Get
        Friend Set(ByVal sBRK2_formulaid As String)
            Me.sBRK2_formulaid = sBRK2_formulaid
        End Set
    End Property
#End Region ' Properties

End Class
