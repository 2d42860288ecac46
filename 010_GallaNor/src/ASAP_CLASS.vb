' Carries an Exists flag, an ASAP3 address mode and an ASAP name, each exposed through a public
' getter and a Friend setter.
Option Strict On
Public Class ASAP_CLASS
#Region "Fields"
    ''' <summary>
    ''' A Boolean despite its s prefix; it backs Exists and starts False.
    ''' </summary>
    Private sExists As Boolean = False
    ''' <summary>
    ''' Defaults to VARIABLE_ADDRESS, so Asap3address returns that value until code in the assembly
    ''' sets another.
    ''' </summary>
    Private eAsap3address As ASAP3_ADDRESS_ENUM = ASAP3_ADDRESS_ENUM.VARIABLE_ADDRESS ' ASAP3 address mode
    Private sAsapname As String = "" ' ASAP variable name
#End Region ' Fields
#Region "Properties"
    Public Property Exists() As Boolean
        Get
            Return Me.sExists
        End Get
        Friend Set(ByVal bExists As Boolean)
            Me.sExists = bExists
        End Set
    End Property
    Public Property Asap3address() As ASAP3_ADDRESS_ENUM
        Get
            Return Me.eAsap3address
        End Get
        Friend Set(ByVal sAsap3address As ASAP3_ADDRESS_ENUM)
            Me.eAsap3address = sAsap3address
        End Set
    End Property

    Public Property Asapname() As String
        Get
            Return Me.sAsapname
        End Get
        Friend Set(ByVal sAsapname As String)
            Me.sAsapname = sAsapname
        End Set
    End Property
#End Region ' Properties

End Class
