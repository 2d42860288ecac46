' Holds three Boolean flags, Exists, ExportA2l and Open, each False by default, readable by any
' caller and set only through Friend setters.
Option Strict On
Public Class EXPORT_CLASS
#Region "Fields"
    Private bExists As Boolean = False
    ''' <summary>
    ''' Stores the value of ExportA2l, so look for this field name when tracing where that property
    ''' is written.
    ''' </summary>
    Private bExportA2ml As Boolean = False
    ''' <summary>
    ''' Backs Open; nothing here sets it, so it stays False until code in the assembly assigns it.
    ''' </summary>
    Private bOpen As Boolean = False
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
    Public Property ExportA2l() As Boolean
        Get
            Return Me.bExportA2ml
        End Get
        Friend Set(ByVal bExportA2l As Boolean)
            Me.bExportA2ml = bExportA2l
        End Set
    End Property
    Public Property Open() As Boolean
        Get
            Return Me.bOpen
        End Get
        Friend Set(ByVal bOpen As Boolean)
            Me.bOpen = bOpen
        End Set
    End Property
#End Region ' Properties

End Class
