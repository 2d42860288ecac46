''' <summary>
''' Holds one format string for a variable and one for each of two axes, with flags for whether a
''' format exists and whether it is valid; every setter is Friend, so only code in the same assembly
''' can fill these, while any caller can read them.
''' </summary>
Public Class FORMAT_CLASS
    ''' <summary>
    ''' The format strings start empty rather than Nothing, so reading an unfilled instance yields
    ''' False and blank formats.
    ''' </summary>
    Private _exists As Boolean = False
    ''' <summary>
    ''' Takes Boolean's default of False until set.
    ''' </summary>
    Private _valid As Boolean
    Private _var_format As String = ""
    Private _axis1_format As String = ""
    Private _axis2_format As String = ""
    Public Property Exists() As Boolean
        Get
            Return _exists
        End Get
        Friend Set(ByVal value As Boolean)
            _exists = value
        End Set
    End Property
    Public Property Valid() As Boolean
        Get
            Return _valid
        End Get
        Friend Set(ByVal value As Boolean)
            _valid = value
        End Set
    End Property
    Public Property Var_format() As String
        Get
            Return _var_format
        End Get
        Friend Set(ByVal value As String)
            _var_format = value
        End Set
    End Property
    Public Property Axis1_format() As String
        Get
            Return _axis1_format
        End Get
        Friend Set(ByVal value As String)
            _axis1_format = value
        End Set
    End Property
    Public Property Axis2_format() As String
        Get
            Return _axis2_format
        End Get
        Friend Set(ByVal value As String)
            _axis2_format = value
        End Set
    End Property
End Class
