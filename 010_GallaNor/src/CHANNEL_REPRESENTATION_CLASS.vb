' Keeps an Exists flag and one representation type from
' A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM, readable by any caller and set only from within
' the assembly.
Option Strict On
Public Class CHANNEL_REPRESENTATION_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Defaults to UNSIGNED_INT_TO_DECIMAL, which RepresentationType returns until a setter call
    ''' replaces it.
    ''' </summary>
    Private eRepresentationType As A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM = A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.UNSIGNED_INT_TO_DECIMAL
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

    Public Property RepresentationType() As A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM
        Get
            Return Me.eRepresentationType
        End Get
        Friend Set(ByVal eRepresentationType As A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM)
            Me.eRepresentationType = eRepresentationType
        End Set
    End Property

#End Region ' Properties
End Class
